using System;

namespace PELTENOR.Shared
{
    public enum SecurityAuthenticationModeConstants
    {
        Basic = 0,
        Windows = 1
    }

    /// <summary>
    /// Values combine with bitwise OR; test with HasFlag or a mask.
    /// </summary>
    [Flags]
    public enum SecurityPermissionFlags
    {
        None = 0,
        Read = 0x0001,
        Add = 0x0002,
        Edit = 0x0004,
        Delete = 0x0008,
        Insert = 0x0010,
        Copy = 0x0020,
        Views = 0x0040,
        Signature = 0x0080,
        PreviousValue = 0x0100,
        AcknowledgeAlarm = 0x0200,
        /// <summary>
        /// Lies outside All (0xFFFF), so a holder of All does not get this flag.
        /// </summary>
        OverrideProtectedFields = 0x10000,
        All = 0xFFFF,
        /// <summary>
        /// Not a permission: passed to GetFlagValues to stand for a value with no flag set.
        /// </summary>
        Should_Show_If_No_Flags_Are_Set = 0x20000
    }

    [Flags]
    public enum SecurityAuthenticationFlags
    {
        None = 0,
        Read = 0x0001,
        Add = 0x0002,
        Edit = 0x0004,
        Delete = 0x0008,
        Insert = 0x0010,
        Copy = 0x0020,
        Views = 0x0040,
        Signature = 0x0080,
        /// <summary>
        /// Here AcknowledgeAlarm is 0x0100, which is PreviousValue in SecurityPermissionFlags, so
        /// the two enums cannot be cast into each other.
        /// </summary>
        AcknowledgeAlarm = 0x0100,
        All = 0xFFFF,
        /// <summary>
        /// Not an authentication: passed to GetFlagValues to stand for a user with no flag set.
        /// </summary>
        Never_Logged_In = 0x10000
    }

    [Flags]
    public enum SecurityRoleFlags
    {
        /// <summary>
        /// Zero, so User means no role flag is set and HasFlag(User) is true for every value.
        /// </summary>
        User = 0,
        Administrator = 0x0001,
        SecurityAdministrator = 0x0002,
        SpecManager = 0x0004,
        ApplicationManager = 0x0008,
        ReportManager = 0x0010,
        ConfigurationManager = 0x0020,
        ToolsAndUtilities = 0x0040
    }

    public enum GeneralFailureCodes
    {
        UnknownError = 0,
        InvalidParameters = 1,
        FileDoesNotExist = 2,
        NothingToDo = 3
    }

}
