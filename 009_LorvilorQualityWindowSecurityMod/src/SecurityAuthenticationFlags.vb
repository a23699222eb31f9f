''' <summary>
''' Bit flags combine by Or, and All sets every low sixteen bits, covering each defined value.
''' </summary>
<Flags()> _
Public Enum SecurityAuthenticationFlags
    None = 0
    Read = 1
    Add = 2
    Edit = 4
    Delete = 8
    Insert = 16
    Copy = 32
    Views = 64
    Signature = 128
    All = 65535
End Enum
