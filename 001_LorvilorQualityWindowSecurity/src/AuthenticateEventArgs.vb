''' <summary>
''' Carries the outcome of an authentication step as a cancellable event argument. The inherited
''' Cancel flag says whether to stop, and CancelMessage holds the text that goes with it. Every
''' constructor sets CancelMessage, defaulting to an empty string, so it is non-null unless a caller
''' passes Nothing.
''' </summary>
Friend Class AuthenticateEventArgs
    Inherits System.ComponentModel.CancelEventArgs


#Region " Properties "

    Private _CancelMessage As String

#End Region


#Region " Public Constructors "

    Public Sub New()

        Me.CancelMessage = ""

    End Sub


    Public Sub New(ByVal cancel As Boolean)

        MyBase.New(cancel)
        Me.CancelMessage = ""
    End Sub


    Public Sub New(ByVal cancel As Boolean, ByVal cancelMessage As String)

        MyBase.New(cancel)
        Me.CancelMessage = cancelMessage
    End Sub

#End Region


#Region " Public Methods "

    Public Property CancelMessage() As String
        Get
            Return _CancelMessage
        End Get
        Set(ByVal value As String)
            _CancelMessage = value
        End Set
    End Property

#End Region


#Region " Private Methods "


#End Region


#Region " Friend Methods "


#End Region


End Class
