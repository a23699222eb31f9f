''' <summary>
''' Contract whose Process method receives an ApplicationViewModel to act on.
''' </summary>
Public Interface IApplicationBindPostProcessor
    Sub Process(viewModel As ApplicationViewModel)
End Interface
