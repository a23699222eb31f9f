Imports System.ComponentModel
Imports System.Drawing.Design
Imports PELTENOR.DocComposer.UI

Imports QW.Logging
Imports QW6Admin.SR

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class CompositeApplicationEditor
    Inherits System.Windows.Forms.UserControl

    'Required by the Windows Form Designer

    ''' <summary>
    ''' This is Shared and ReadOnly, so every editor instance uses one color value, built once when
    ''' the type is first used.
    ''' </summary>
    Private Shared ReadOnly SelectedRowBackColor As Color = Color.FromArgb(214, 230, 255)
    ''' <summary>
    ''' Being ReadOnly, this can only be assigned in its declaration or in a constructor.
    ''' </summary>
    Private ReadOnly _Logger As QWLogger = New QWLogger(GetType(CompositeApplicationEditor))

    Private _CopyDataObject As DataObject
    ''' <summary>
    ''' None of these styles is created here. Each one stays Nothing until assigned, so any code
    ''' that applies them must run after they are set.
    ''' </summary>
    Private _NewCellStyle As DataGridViewCellStyle
    Private _ChangedCellStyle As DataGridViewCellStyle
    Private _DisabledCellStyle As DataGridViewCellStyle
    Private _BooleanCellStyle As DataGridViewCellStyle
    Private _BooleanChangedCellStyle As DataGridViewCellStyle
    Private _BooleanDisabledCellStyle As DataGridViewCellStyle
    Private _ErrorCellStyle As DataGridViewCellStyle


    ''' <summary>
    ''' This is Nothing until a model is assigned. Members that read it before then must allow for
    ''' that.
    ''' </summary>
    Private _ViewModel As ApplicationViewModel
    Private _GridViewVariableNumberColumn As DataGridViewColumn
    Private _VariableViewPropertyGridHelper As PropertyGridHelper
    Private _TemplateViewPropertyGridHelper As PropertyGridHelper


    ''' <summary>
    ''' A BindingList raises ListChanged on add, remove and reset, so controls bound to it follow
    ''' changes without being refreshed by hand.
    ''' </summary>
    Private _Documents As New BindingList(Of DocumentViewModel)()
    ''' <summary>
    ''' This defaults to False until set.
    ''' </summary>
    Private _HelpPaneVisible As Boolean

    ''' <summary>
    ''' This holds the arguments of an earlier grid event, not a fresh read of the pointer, so it
    ''' can be out of date. It is Nothing until first set.
    ''' </summary>
    Private _gridMouseLocation As DataGridViewCellEventArgs
    ''' <summary>
    ''' An Integer field starts at 0, which is also the index of the first row. Zero alone therefore
    ''' cannot mean that no row is highlighted.
    ''' </summary>
    Private _highlightedGridRowIndex As Integer = -1

    ' This event is raised when the save button is pressed, indicating that
    ' the client program should save the model.
    Public Event SaveButtonClicked As SaveButtonClickedEventHandler

    ' This event is raised when the save as button is pressed.  SaveAs is
    ' similar to save except that the user must supply a file rather then
    ' using the app's default file.
    Public Event SaveAsButtonClicked As SaveAsButtonClickedEventHandler

    ' This event is raised when the archive button is pressed, indicating that
    ' the client program should put the current application to archive.
    Public Event ArchiveButtonClicked As ArchiveButtonClickedEventHandler

End Class
