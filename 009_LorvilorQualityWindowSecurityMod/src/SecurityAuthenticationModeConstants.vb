''' <summary>
''' Two exclusive modes, not flags: Basic is 0 and Windows is 1.
''' </summary>
Public Enum SecurityAuthenticationModeConstants
    Basic
    Windows
End Enum
