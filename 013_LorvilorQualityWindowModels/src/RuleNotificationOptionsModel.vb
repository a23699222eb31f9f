''' <summary>
''' Holds the notification settings for one rule, keyed by a text identifier: sender, recipient,
''' subject, and text and HTML templates, with a matching acknowledgement set and flags to enable
''' them. Clone uses MemberwiseClone; because every field is a string or Boolean, the copy can be
''' changed without affecting the original.
''' </summary>
Public Class RuleNotificationOptionsModel
    Implements ICloneable
    Public Property RuleIdentifier As String
    Public Property Enabled As Boolean
    Public Property FromAddress As String
    Public Property ToAddress As String
    Public Property Subject As String
    Public Property TextTemplate As String
    Public Property HTMLTemplate As String
    Public Property AcknowledgementEnabled As Boolean
    Public Property AcknowledgementFromAddress As String
    Public Property AcknowledgementToAddress As String
    Public Property AcknowledgementSubject As String
    Public Property AcknowledgementTextTemplate As String
    Public Property AcknowledgementHTMLTemplate As String
    Public Property RequireAcknowledgement As Boolean

    Public Function Clone() As Object Implements System.ICloneable.Clone
        Return Me.MemberwiseClone
    End Function
End Class
