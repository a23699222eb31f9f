' A modal property-grid editor for data-source addresses. It fills a dialog with address templates
' for the property being edited, shows the dialog through the editor service and returns the value
' the dialog builds. The templates offered depend on the property's name: InputFile gets read
' templates, OutputFile gets write templates, and any other name leaves the list empty. Each
' template is a prefix followed by placeholders in braces, such as {TagName}.
Imports System
Imports System.Windows.Forms
Imports System.Windows.Forms.Design
Imports System.ComponentModel
Imports System.Drawing.Design

Public Class InputOutputEditor
    Inherits UITypeEditor

    Public Overrides Function GetEditStyle(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.Drawing.Design.UITypeEditorEditStyle
        Return UITypeEditorEditStyle.Modal
    End Function

    Public Overrides Function EditValue(ByVal context As System.ComponentModel.ITypeDescriptorContext, _
                                        ByVal provider As System.IServiceProvider, ByVal value As Object) As Object
        Dim iwfes As IWindowsFormsEditorService = _
            CType(provider.GetService(GetType(IWindowsFormsEditorService)), System.Windows.Forms.Design.IWindowsFormsEditorService)

        ' Using disposes the dialog on both return paths below.
        Using editor As New InputOutputEditorDialog()
            ' The input list has two entries the output list lacks, FIX and CON, so those sources
            ' are offered only for reading.
            If context.PropertyDescriptor.Name = "InputFile" Then
                editor.AddProtocol("Read value from DDE Server", "DDE:{AppName}|{TopicName}!{TagName}")
                editor.AddProtocol("Read value from Remote OPC Server", "OPC://{Node}/{ProgID}/{TagName}")
                editor.AddProtocol("Read value from Local OPC Server", "OPC:/{ProgID}/{TagName}")
                editor.AddProtocol("Read value from Remote QW DataHub", "TCP:{Address}:{Port}!{TagName}")
                editor.AddProtocol("Read value from Local QW DataHub", "HUB:{TagName}")
                editor.AddProtocol("Read value from iFix Server", "FIX:{TagName}")
                editor.AddProtocol("Read value from eDNA Server", "DNA:{TagName}")
                editor.AddProtocol("Read value from an ADU Digital I/O device", "DIO:{ModelNo}|{SerialNo}!{Command}")
                editor.AddProtocol("Return back a constant value", "CON:{ConstantValue}")
                editor.AddProtocol("Return value from Excel Spreadsheet", "XLS:{FileName};{SheetName};{Address}")
            ElseIf context.PropertyDescriptor.Name = "OutputFile" Then
                editor.AddProtocol("Write value to DDE Server", "DDE:{AppName}|{TopicName}!{TagName}")
                editor.AddProtocol("Write value to Remote OPC Server", "OPC://{Node}/{ProgID}/{TagName}")
                editor.AddProtocol("Write value to Local OPC Server", "OPC:/{ProgID}/{TagName}")
                editor.AddProtocol("Write value to Remote QW DataHub", "TCP:{Address}:{Port}!{TagName}")
                editor.AddProtocol("Write value to Local QW DataHub", "HUB:{TagName}")
                editor.AddProtocol("Write value to eDNA Server", "DNA:{TagName}")
                editor.AddProtocol("Write value to an ADU Digital I/O device", "DIO:{ModelNo}|{SerialNo}!{Command}")
                editor.AddProtocol("Write value to Excel Spreadsheet", "XLS:{FileName};{SheetName};{Address}")
            End If
            ' OK returns the value the dialog built. Otherwise the base EditValue runs, which for
            ' UITypeEditor hands back the value it was given.
            If iwfes.ShowDialog(editor) = System.Windows.Forms.DialogResult.OK Then
                Return editor.GetEditorValue()
            End If
            Return MyBase.EditValue(context, provider, value)
        End Using

    End Function

End Class
