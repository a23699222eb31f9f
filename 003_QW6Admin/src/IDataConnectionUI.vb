''' <summary>
''' Connection-string prompts owned by hwnd: PromptNew creates one, PromptEdit changes cs.
''' </summary>
Friend Interface IDataConnectionUI
    Function PromptNew(hwnd As System.Windows.Forms.IWin32Window) As String
    Function PromptEdit(hwnd As System.Windows.Forms.IWin32Window, cs As String) As String
End Interface
