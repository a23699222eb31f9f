' Exposes a Windows Forms progress bar to COM clients as a control by forwarding each property to
' the inner ProgressBar1 that InitializeComponent builds. Enum properties are converted between
' the COM-facing enums and their Windows Forms counterparts. Anchor and Enabled shadow the base
' members so they can implement the interface. An override copies each change of enabled state
' down to the inner bar, and shared hooks run when the assembly is registered or unregistered for
' COM.
Imports System.Runtime.InteropServices

<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)> _
<System.Runtime.InteropServices.Guid("927479E7-1275-40AA-BCC3-8CB4C192A927")> _
<System.Runtime.InteropServices.ComSourceInterfaces(GetType(IProgressBarWrapperEvents))> _
 Public Class ProgressBarWrapper
    Implements IProgressBarWrapper

    Public Sub New()
        ' InitializeComponent must run before any property is used, since every forwarded property
        ' reads or writes ProgressBar1.
        MyBase.New()
        InitializeComponent()
    End Sub

    Public Property Maximum() As Integer Implements IProgressBarWrapper.Maximum
        Get
            Return Me.ProgressBar1.Maximum
        End Get
        Set(ByVal value As Integer)
            Me.ProgressBar1.Maximum = value
        End Set
    End Property

    Public Property Mininum() As Integer Implements IProgressBarWrapper.Mininum
        Get
            Return Me.ProgressBar1.Minimum
        End Get
        Set(ByVal value As Integer)
            Me.ProgressBar1.Minimum = value
        End Set
    End Property

    Public Property Style() As ProgressBarWrapperStyle Implements IProgressBarWrapper.Style
        Get
            ' CType keeps the underlying number, so each ProgressBarWrapperStyle member must have
            ' the same value as the matching ProgressBarStyle member.
            Return CType(Me.ProgressBar1.Style, ProgressBarWrapperStyle)
        End Get
        Set(ByVal value As ProgressBarWrapperStyle)
            Me.ProgressBar1.Style = CType(value, System.Windows.Forms.ProgressBarStyle)
        End Set
    End Property

    Public Property Value() As Integer Implements IProgressBarWrapper.Value
        Get
            Return Me.ProgressBar1.Value
        End Get
        Set(ByVal value As Integer)
            ' The inner bar throws ArgumentOutOfRangeException for a value outside Minimum to
            ' Maximum, for example 150 when Maximum is 100.
            Me.ProgressBar1.Value = value
        End Set
    End Property

    Public Shadows Property Anchor() As ControlAnchorStyles Implements IProgressBarWrapper.Anchor
        Get
            ' This uses the same numeric cast as Style, so the ControlAnchorStyles flags must
            ' match the AnchorStyles bits one for one.
            Return CType(MyBase.Anchor, ControlAnchorStyles)
        End Get
        Set(ByVal value As ControlAnchorStyles)
            MyBase.Anchor = CType(value, System.Windows.Forms.AnchorStyles)
        End Set
    End Property

    Public Shadows Property Enabled() As Boolean Implements IProgressBarWrapper.Enabled
        Get
            Return MyBase.Enabled
        End Get
        Set(ByVal value As Boolean)
            MyBase.Enabled = value
        End Set
    End Property
    Protected Overrides Sub OnEnabledChanged(ByVal e As System.EventArgs)
        MyBase.OnEnabledChanged(e)
        ' This runs after the base handling, so the inner bar's own Enabled follows whatever value
        ' this control now reports.
        ProgressBar1.Enabled = Me.Enabled
    End Sub

#Region " Com Registration "

    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
    <ComRegisterFunction()> _
    Private Shared Sub ComRegisterFunction(ByVal t As Type)
        Try
            ' COM registration passes in the type being registered, and the work is handed to the
            ' helper.
            AxCtrlHelper.RegasmRegisterControl(t)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
    <ComUnregisterFunction()> _
    Private Shared Sub ComUnregisterFunction(ByVal t As Type)
        Try
            ' This is the counterpart of the register hook and is called when the assembly is
            ' unregistered.
            AxCtrlHelper.RegasmUnregisterControl(t)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

#End Region

End Class
