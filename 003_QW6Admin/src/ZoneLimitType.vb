''' <summary>
''' Three ways a zone limit can be set: blank, calculated or fixed.
''' </summary>
Public Enum ZoneLimitType
    Blank
    Calculated
    Fixed
End Enum
