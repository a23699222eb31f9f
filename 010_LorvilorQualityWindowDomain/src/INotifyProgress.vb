''' <summary>
''' Receives a status message with a completion percentage as work proceeds.
''' </summary>
Public Interface INotifyProgress
    Sub ProgressChanged(message As String, progressPercent As Integer)
End Interface
