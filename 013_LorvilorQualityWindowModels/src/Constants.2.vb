Public Module Constants

    ''' <summary>
    ''' This enumeration represents all the available security role levels.
    ''' </summary>
    <Flags()>
    <System.ComponentModel.TypeConverter(GetType(SecurityLevelEnumConverter))>
    Public Enum SecurityLevelFlags
        ''' <summary>
        ''' HasFlag(NoRestrictions) is true for every value, so compare with = to detect it.
        ''' </summary>
        NoRestrictions = 0 ' Keep this one as the first
        Read = 1
        Add = 2
        Edit = 4
        Insert = 8
        Copy = 16
        Delete = 32
        Views = 64
        Signature = 128
        ''' <summary>
        ''' This bit has no counterpart in SecurityLevelAuthenticationFlags, which otherwise uses
        ''' the same values from Read through Signature.
        ''' </summary>
        AcknowledgeAlarm = 256
    End Enum

    ''' <summary>
    ''' This enumeration represents roles available.
    ''' </summary>
    <Flags()>
    Public Enum SecurityRoleFlags
        ''' <summary>
        ''' User has no bits, so a user also holding Admin or SecurityAdmin still passes
        ''' HasFlag(User); compare with = instead.
        ''' </summary>
        User = 0 ' Keep this one as the first
        Admin = 1
        SecurityAdmin = 2
    End Enum

    ''' <summary>
    ''' These flags are used to mark the specific screen that is being secured (or about to be secured).
    ''' </summary>
    ''' <remarks>
    ''' Use the number of these screens to determine the start offset when adding the user screen security
    ''' </remarks>
    <Flags()>
    Public Enum ApplicationScreenFlags
        ''' <summary>
        ''' With no bits set, HasFlag(All) is true for every value, so test for All by equality.
        ''' </summary>
        All = 0
        LogSheet = 1
        Alarm = 2
        Control = 4
        Relate = 8
        Compare = 16
        Prioritize = 32
        Trieto = 64
        Report = 128
        HatChart = 256
        ''' <summary>
        ''' Bit 512 is unassigned here, so a mask of every screen is not a run of contiguous bits.
        ''' </summary>
        Multiline = 1024
        Update = 2048
    End Enum

    ''' <summary>
    ''' These flags are used to mark the specific components of security within a particular screen
    ''' </summary>
    <Flags()>
    Public Enum SecurityLevelAuthenticationFlags
        Undefined = 0
        Read = 1
        Add = 2
        Edit = 4
        Insert = 8
        Copy = 16
        Delete = 32
        Views = 64
        Signature = 128
    End Enum

    ''' <summary>
    ''' List of methods used when calculating target values
    ''' </summary>
    Public Enum TargetMethod
        FixedTarget
        CalculatedTarget
    End Enum

    ''' <summary>
    ''' Members take implicit values 0 to 5, so inserting one changes the number of every member
    ''' after it.
    ''' </summary>
    Public Enum LimitMethod
        Population
        MovingRangeEstimate
        LowVariation
        HighVariation
        LowAverage
        HighAverage
    End Enum

    Public Enum FieldType
        Text
        Popup
        Lookup
        Numeric
        Average
        Range
        Calculated
        [Date]
        CheckBox
        QWSECTION
        QWRECORD
        Multipicklist
        ' Other names callers use for the types above: 010's type codes T, P, L, A, R, C and 003's names.
        Trait = Text
        ALPHANUMERIC = Text
        Part = Popup
        DropDown = Popup
        Lot = Lookup
        Quantitative = Numeric
        Angle = Average
        RunoutTotalIndicatorReading = Range
        Viewer = Range
        Coordinate = Calculated
        Calculation = Calculated
        Number = Numeric
        Charater = Text
    End Enum

    ''' <summary>
    ''' All the possible report types that apply to a given variable.
    ''' </summary>
    ''' <remarks>
    '''   *VI*(QSPC.StatsVar.ED)<GENVB.CodeLocked>
    '''   06/08/10 - Removed Attribute Constant reports.
    ''' </remarks>
    Public Enum ReportType
        Variable = 0
        VariableTargetRange
        AttributeMeasurable
        AttributeCount1
        AttributeCount3
        ''' <summary>
        ''' Value 5 is skipped: the members above run 0 to 4, and the explicit 6 keeps this member
        ''' and the ones after it from sliding down.
        ''' </summary>
        AttributeCount5 = 6
        AttributeCount10 = 7
        AttributeCount20 = 8
        ''' <summary>
        ''' This member takes the implicit value 9, following AttributeCount20 = 8.
        ''' </summary>
        AttributeCount30
        ' Other names callers use for the types above (010's codes V, VT, A, A1 to A30; 003's spellings).
        Values = Variable
        Variables = Variable
        Results = VariableTargetRange
        A = AttributeMeasurable
        AttributeMeasureable = AttributeMeasurable
        A1 = AttributeCount1
        A3 = AttributeCount3
        A5 = AttributeCount5
        A10 = AttributeCount10
        A20 = AttributeCount20
        A30 = AttributeCount30
    End Enum

    ''' <summary>
    ''' All the possible statistic IDs
    ''' </summary>
    Public Enum StatisticIdentifier
        ''' <summary>
        ''' The numbers are explicit and have gaps (4, 5, 30, 31, 52 to 54, 91 to 93), so they
        ''' cannot be treated as a dense zero-based range for loops or array indexes.
        ''' </summary>
        NUMPOINTS = 1
        TARGETDEV = 2
        POPSD = 3
        RANGESD = 6
        MAXVALUE = 7
        CALCUSL = 8
        CALCUCL = 9
        CALCUWL = 10
        AVERAGE = 11
        CALCLWL = 12
        CALCLCL = 13
        CALCLSL = 14
        MINVALUE = 15
        MEDIAN = 16
        OBSPPM = 17
        OBSPCT = 18
        CALCPPM = 19
        CALCPCT = 20
        CR = 21
        TZ = 22
        CPK = 23
        CV = 24
        RULE = 25
        RANGEUCL = 26
        RANGEAVG = 27
        RANGEUWL = 28
        RANGELWL = 29
        SUM = 32
        LASTVALUE = 33
        SDMETHOD = 34
        AVGMETHOD = 35
        CP = 36 ' short term capability ratio
        SIGMA = 37 ' sigma 6.0
        VNO = 38
        VNAME = 39
        VXREF = 40
        VTYPE = 41
        VLENGTH = 42
        VDECIMALS = 43
        VSAMPLING = 44
        VREPTYPE = 45
        VMAX = 46
        VUSL = 47
        VUCL = 48
        VUWL = 49
        VTGT = 50
        VLWL = 51
        VLCL = 55
        VLSL = 56
        VMIN = 57
        VUNITS = 58
        VCATEGORY = 59
        VLIMITSBASEDON = 60
        VLIMITSCENTEREDON = 61
        OBSPPM_LWL = 62
        OBSPCT_LWL = 63
        CALCPPM_LWL = 64
        CALCPCT_LWL = 65
        OBSPPM_LCL = 66
        OBSPCT_LCL = 67
        CALCPPM_LCL = 68
        CALCPCT_LCL = 69
        OBS_N_OSL = 70
        CALC_N_OSL = 71
        OBSPCT_BELOW_LSL = 72
        OBSPPM_BELOW_LSL = 73
        OBS_N_BELOW_LSL = 74
        CALCPCT_BELOW_LSL = 75
        CALCPPM_BELOW_LSL = 76
        CALC_N_BELOW_LSL = 77
        OBS_N_BELOW_LCL = 78
        CALC_N_BELOW_LCL = 79 ' not used
        OBS_N_BELOW_LWL = 80
        CALC_N_BELOW_LWL = 81 ' not used
        OBSPCT_BELOW_TGT = 82
        OBSPPM_BELOW_TGT = 83
        OBS_N_BELOW_TGT = 84
        CALCPCT_BELOW_TGT = 85
        CALCPPM_BELOW_TGT = 86
        CALC_N_BELOW_TGT = 87
        OBSPCT_ON_TGT = 88
        OBSPPM_ON_TGT = 89
        OBS_N_ON_TGT = 90
        OBSPCT_ABOVE_TGT = 94
        OBSPPM_ABOVE_TGT = 95
        OBS_N_ABOVE_TGT = 96
        CALCPCT_ABOVE_TGT = 97
        CALCPPM_ABOVE_TGT = 98
        CALC_N_ABOVE_TGT = 99
        OBSPCT_ABOVE_UWL = 100
        OBSPPM_ABOVE_UWL = 101
        OBS_N_ABOVE_UWL = 102
        CALCPCT_ABOVE_UWL = 103
        CALCPPM_ABOVE_UWL = 104
        CALC_N_ABOVE_UWL = 105
        OBSPCT_ABOVE_UCL = 106
        OBSPPM_ABOVE_UCL = 107
        OBS_N_ABOVE_UCL = 108
        CALCPCT_ABOVE_UCL = 109
        CALCPPM_ABOVE_UCL = 110
        CALC_N_ABOVE_UCL = 111
        OBSPCT_ABOVE_USL = 112
        OBSPPM_ABOVE_USL = 113
        OBS_N_ABOVE_USL = 114
        CALCPCT_ABOVE_USL = 115
        CALCPPM_ABOVE_USL = 116
        CALC_N_ABOVE_USL = 117
        UCIoPPM = 118
        UCIcPPM = 119
        CURRENT_USL = 120
        CURRENT_UCL = 121
        CURRENT_UWL = 122
        CURRENT_TGT = 123
        CURRENT_LWL = 124
        CURRENT_LCL = 125
        CURRENT_LSL = 126
    End Enum

End Module
