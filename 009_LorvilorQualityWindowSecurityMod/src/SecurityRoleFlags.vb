''' <summary>
''' Roles combine by Or, e.g. Administrator Or SpecManager gives 5, and User, being 0, means no role
''' bit is set.
''' </summary>
<Flags()> _
Public Enum SecurityRoleFlags
    User = 0
    Administrator = 1
    SecurityAdministrator = 2
    SpecManager = 4
    ApplicationManager = 8
    ReportManager = 16
    ConfigurationManager = 32
    ToolsAndUtilities = 64
End Enum
