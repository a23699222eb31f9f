Public Class DisplayLengthFixBindPostProcessor
    Implements IApplicationBindPostProcessor

    Private ReadOnly _Logger As New QW.Logging.QWLogger(GetType(DisplayLengthFixBindPostProcessor))

    Public Sub Process(viewModel As ApplicationViewModel) Implements IApplicationBindPostProcessor.Process
        If viewModel Is Nothing Then Return
        If Not IO.File.Exists(viewModel.FileName) Then Return

        ' ReadLines streams the file, and Any stops at the first matching line.
        If Not IO.File.ReadLines(viewModel.FileName).Any(Function(line) line.Contains("QWVERSION") AndAlso line.Contains("= 6.1.0.234")) Then
            Return
        End If

        Dim fixNeeded As Boolean = False
        For Each f In viewModel.Fields
            ' Section and record fields are skipped. Every other field gets DisplayLength set to
            ' Length.
            If f.Type <> Lorvilor.QualityWindow.Models.Constants.FieldType.QWSECTION _
                AndAlso f.Type <> Lorvilor.QualityWindow.Models.Constants.FieldType.QWRECORD _
                AndAlso f.Length <> f.DisplayLength _
            Then
                f.DisplayLength = f.Length
                fixNeeded = True
            End If
        Next
        If fixNeeded Then
            _Logger.LogError("[{name}], Found display length issue from version 6.1.234. It was fixed. File: {file}", "Process", viewModel.FileName)
            ' The archive is taken before SaveSchema writes the corrected schema.
            viewModel.Archive("FIX_DISPLAYLENGTH")
            viewModel.SaveSchema()
        End If
    End Sub

End Class
