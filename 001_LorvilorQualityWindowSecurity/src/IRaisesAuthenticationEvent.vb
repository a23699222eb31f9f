' Gives implementers one Authenticate event carrying AuthenticateEventArgs for credential checks.
Imports Lorvilor.QualityWindow.SecurityDomain


Interface IRaisesAuthenticationEvent
    Event Authenticate(ByVal sender As Object, ByVal e As AuthenticateEventArgs)

End Interface
