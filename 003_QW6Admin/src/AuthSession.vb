' Tracks one security user's session as a twenty-minute window that starts when the object is
' built. SessionExpired checks the stored end time against the local clock on each read, and
' callers keep the session alive by calling Extend.
Imports Lorvilor.QualityWindow.Security

Public Class AuthSession


	Public Sub New(user As ISecurityUser)
		_user = user
		_sessionStartTime = DateTime.Now
		_sessionEndTime = _sessionStartTime.AddMinutes(20)
	End Sub

	#Region " Fields "

    Private _user As ISecurityUser
    Private _sessionStartTime As DateTime
    Private _sessionEndTime As DateTime

#End Region

#Region " Properties "

    Public ReadOnly Property SessionStartTime() As DateTime
        Get
            Return _sessionStartTime
        End Get
    End Property

    Public ReadOnly Property SessionEndTime() As DateTime
        Get
            Return _sessionEndTime
        End Get
    End Property

    Public ReadOnly Property SessionExpired() As Boolean
        Get
            Return (_sessionEndTime < DateTime.Now)
        End Get
    End Property

    Public ReadOnly Property User() As ISecurityUser
        Get
            Return _user
        End Get
    End Property


#End Region

#Region " Static Members "

    ''' <summary>
    ''' Returns the new session typed as Object, so callers must cast it to AuthSession to read its
    ''' members.
    ''' </summary>
    Public Shared Function Create(user As ISecurityUser) As Object
        Return New AuthSession(user)
    End Function

#End Region

#Region " Public Members "

    ''' <summary>
    ''' Extend the SessionEndTime by 20 minutes
    ''' </summary>
    Public Sub Extend()
		' Adds twenty minutes to the old end time, not to the current time. A session created at
		' 9:00 and extended at 9:30 ends at 9:40, which is already past.
		_sessionEndTime = _sessionEndTime.AddMinutes(20)
	End Sub


#End Region
End Class
