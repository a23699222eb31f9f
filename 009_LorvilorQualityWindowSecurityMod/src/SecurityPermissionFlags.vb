''' <summary>
''' Permission bits combine by Or, e.g. Read Or Edit gives 5, while All sets sixteen bits.
''' </summary>
<Flags()> _
Public Enum SecurityPermissionFlags
    None = 0
    Read = 1
    Add = 2
    Edit = 4
    Delete = 8
    Insert = 16
    Copy = 32
    Views = 64
    Signature = 128
    PreviousValue = 256
    All = 65535
End Enum
