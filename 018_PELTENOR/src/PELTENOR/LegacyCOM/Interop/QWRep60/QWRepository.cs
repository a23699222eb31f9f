/*
 * Data holders for repository views, fields, statistics, popups and rule violations. Also holds
 * the logic that places a measured value in a zone among a field's seven named limits, and the
 * parsing of bracketed format codes in field format strings. Each QWDataFieldLimitsWrapper owns
 * one limit object per key USL, UCL, UWL, TGT, LWL, LCL and LSL. Switching it to x-bar mode flags
 * every limit, which changes the type and current value each limit reports. QWDataFieldFormats
 * extracts the text inside NAME[...] codes and stores per-instance format values keyed by
 * upper-case name.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;

namespace PELTENOR.LegacyCOM.Interop.QWRep60
{
    public class QWRuleViolationWrapper
    {
        public string ViewName { get; set; }

        public int VariableNo { get; set; }

        public string RuleName { get; set; }

        public DateTime? LogSheetRecordKey { get; set; }

        public string LastValue { get; set; }

        public QWDataFieldLimitsWrapper Limits { get; set; }

        public string Zone { get; set; }
        public int MinWindowSize { get; set; }
        public int MaxWindowSize { get; set; }
    }

    public class QWStatisticWrapper
    {
        public string Abbreviation { get; set; }

        public string Description { get; set; }
        public bool Enabled { get; set; }

        public int StatType { get; set; }
    }

    public class QWPopupDataWrapper
    {
        public string File { get; set; }

        public int LevelKey { get; set; }

        public int DisplayPopupFieldNo { get; set; }

        public int LookupVariableNo { get; set; }
    }

    public class QWLimitWrapper
    {
        /// <summary>
        /// Copies the raw stored type rather than what the Type getter computes; IsXBarCalculated
        /// is not copied, so the copy starts outside x-bar mode.
        /// </summary>
        public QWLimitWrapper(QWLimitWrapper source)
        {
            Name = source.Name;
            _type = source._type;
            Value = source.Value;
            CalculatedValue = source.CalculatedValue;
            CalculatedXBarValue = source.CalculatedXBarValue;
            Color = source.Color;
            BlankWhenXBarCalculated = source.BlankWhenXBarCalculated;
        }
        public QWLimitWrapper(string name, bool blankWhenXBarCalculated = false)
        {
            Name = name;
            BlankWhenXBarCalculated = blankWhenXBarCalculated;
        }

        /// <summary>
        /// Chains to the name-only constructor, then replaces the default colour.
        /// </summary>
        public QWLimitWrapper(string name, Color backColor, bool blankWhenXBarCalculated = false) : this(name, blankWhenXBarCalculated)
        {
            Color= backColor;
        
        }

        public string Name { get; private set; }
        public QWLimitTypes Type
        {
            // In x-bar mode the stored type is ignored: limits built with blankWhenXBarCalculated
            // report Blank and the rest report Calculated. Otherwise the stored value is returned,
            // which starts as the enum's zero value.
            get
            {
                if (IsXBarCalculated)
                {
                    if(BlankWhenXBarCalculated)
                        return QWLimitTypes.Blank;
                    else
                    return QWLimitTypes.Calculated;
                }
                return _type;
            }
            // A type set while in x-bar mode is kept but only shows once the mode is turned off.
            set { _type = value; }
        }
        public double Value { get; set; }
        public double CalculatedValue { get; set; }
        public double CalculatedXBarValue { get; set; }

        public Color Color { get; private set; } = Color.FromArgb(0, 174, 180);

        public bool IsXBarCalculated { get; internal set; }

        public bool BlankWhenXBarCalculated { get; private set; }

        public double CurrentValue
        {
            // In x-bar mode this is always CalculatedXBarValue, even for limits whose Type is
            // Blank. Otherwise it is CalculatedValue or Value by type, and 0 for any other type; a
            // Fixed limit with Value 7 and CalculatedValue 6.5 yields 7.
            get
            {
                if(IsXBarCalculated)
                {
                    return CalculatedXBarValue;
                }

                switch (Type)
                {
                    case QWLimitTypes.Calculated:
                        return CalculatedValue;
                    case QWLimitTypes.Fixed:
                        return Value;
                    default:
                        return 0;
                }
            }
        }

        private QWLimitTypes _type = new QWLimitTypes();
    }

    public class QWViewInfoWrapper
    {
        public string Name { get; set; }
        public int No { get; set; }
    }

    public class QWDataFieldWrapper
    {
        public string Name { get; set; }

        public string Required { get; set; }

        /// <summary>
        /// Indicates whether the field is protected from changes.
        /// Protected fields have a 'Required' property value of 'P'.
        /// </summary>
        public bool Protected => !string.IsNullOrEmpty(Required) && Required.Equals("P", StringComparison.OrdinalIgnoreCase);

        public string FormatString { get; set; }

        public int ApplicationVariableNo { get; set; }

        public int VariableNo { get; set; }
        public int RangeApplicationVariableNo { get; set; }

        public QWDataFieldTypes Type { get; set; }

        public string Units { get; set; }

        public int Sample { get; set; }

        public bool UpperCase { get; set; }

        public double MaxValue { get; set; }

        public double MinValue { get; set; }

        public int MaxLength { get; set; }

        public int Decimals { get; set; }

        public string HelpFile { get; set; }

        public string InputFile { get; set; }

        public string OutputFile { get; set; }

        /// <summary>
        /// A public field, not a property, so callers add or replace entries directly; it starts
        /// empty.
        /// </summary>
        public Dictionary<string, string> Properties = new Dictionary<string, string>();

        public QWPopupDataWrapper Popup { get; set; }

        public int AvgCount { get; set; }

        public string Calculation { get; set; }
        public int Statistic { get; set; }
        /// <summary>
        /// Created once per field and never replaced, so every holder of this reference sees later
        /// limit changes.
        /// </summary>
        public QWDataFieldLimitsWrapper Limits { get; } = new QWDataFieldLimitsWrapper();
        public QWCalculationTypes CalculationType
        {
            // Only Calculated fields map their Calculation text; every other field type reports
            // None without reading it.
            get
            {
                if (Type != QWDataFieldTypes.Calculated)
                    return QWCalculationTypes.None;

                return QWMapper.ToQWCalculationType(Calculation);
            }
        }
    }

    public class QWDataFieldLimitsWrapper
    {
        /// <summary>
        /// A new list is built on each call, but it holds the same limit objects, so later changes
        /// to a limit show through it.
        /// </summary>
        public IReadOnlyList<QWLimitWrapper> GetNonBlankLimits()
        {
            return _limits.Values.Where(l => l.Type != QWLimitTypes.Blank).ToList().AsReadOnly();
        }

        /// <summary>
        /// The name is upper-cased because the dictionary compares case-sensitively, so "ucl" finds
        /// UCL; an unknown name returns null and a null name throws.
        /// </summary>
        public QWLimitWrapper GetLimit(string limitName)
        {
            if(!_limits.TryGetValue(limitName.ToUpper(), out var limit))
            {
                return null;
            }
            return limit;
        }

        public bool LimitsAreXBarCalculated
        {
            get { return _limitsAreXBarCalculated; }
            // Pushes the flag to every limit so their Type and CurrentValue switch together; the
            // field alone would leave the limits unchanged.
            set
            {
                _limitsAreXBarCalculated = value;
                foreach (var limit in _limits)
                {
                    limit.Value.IsXBarCalculated = value;
                }
            }
        }

        /// <summary>
        /// With the built-in set, x-bar mode always makes this true, because UCL, UWL, TGT, LWL and
        /// LCL then report Calculated.
        /// </summary>
        public bool HasLimits => _limits.Any(x => x.Value.Type != QWLimitTypes.Blank);

        /// <summary>
        /// These indexers rely on the seven keys set up in _limits, which no code here removes.
        /// </summary>
        public QWLimitWrapper USL => _limits["USL"];
        public QWLimitWrapper UCL => _limits["UCL"];
        public QWLimitWrapper UWL => _limits["UWL"];
        public QWLimitWrapper TGT => _limits["TGT"];
        public QWLimitWrapper LWL => _limits["LWL"];
        public QWLimitWrapper LCL => _limits["LCL"];
        public QWLimitWrapper LSL => _limits["LSL"];

        /// <summary>
        /// On each side the checks run from the outermost limit inward, so the first crossed limit
        /// returned is the most severe one.
        /// </summary>
        public QWLimitWrapper FindLimitRangeForValue(double value)
        {
            // find limit range value falls below
            if(LimitsAreXBarCalculated)
            {
                // In x-bar mode the specification limits are skipped and values are compared with
                // CalculatedXBarValue; with UCL at 12 and UWL at 10, a value of 11 returns UWL and
                // 13 returns UCL.
                if (UCL.Type != QWLimitTypes.Blank && value > UCL.CalculatedXBarValue)
                    return UCL;
                if (UWL.Type != QWLimitTypes.Blank && value > UWL.CalculatedXBarValue)
                    return UWL;
                if (LCL.Type != QWLimitTypes.Blank && value < LCL.CalculatedXBarValue)
                    return LCL;
                if (LWL.Type != QWLimitTypes.Blank && value < LWL.CalculatedXBarValue)
                    return LWL;
                return TGT;
            }
            // With fixed limits USL 10, UCL 8, UWL 7, LWL 3, LCL 2 and LSL 0: 9 returns UCL, 7.5
            // returns UWL and 1 returns LCL, while 5 crosses nothing and goes on to the target
            // test.
            if (USL.Type != QWLimitTypes.Blank && value > USL.CurrentValue)
                return USL;
            if (UCL.Type != QWLimitTypes.Blank && value > UCL.CurrentValue)
                return UCL;
            if (UWL.Type != QWLimitTypes.Blank && value > UWL.CurrentValue)
                return UWL;
            if (LSL.Type != QWLimitTypes.Blank && value < LSL.CurrentValue)
                return LSL;
            if (LCL.Type != QWLimitTypes.Blank && value < LCL.CurrentValue)
                return LCL;
            if (LWL.Type != QWLimitTypes.Blank && value < LWL.CurrentValue)
                return LWL;

            // The value has crossed no non-blank limit here; it is compared with the innermost
            // non-blank limit on each side, so 5 against LWL 3 and UWL 7 gives TGT, and a side
            // with no limits counts as open.
            var lowerLimit = GetClosestLowerLimit();
            var upperLimit = GetClosestUpperLimit();

            var betweenLowerLimit = lowerLimit == null || value >= lowerLimit.CurrentValue;
            var betweenUpperLimit = upperLimit == null || value <= upperLimit.CurrentValue;

            bool inTargetLimitRange = betweenLowerLimit && betweenUpperLimit;
            if (inTargetLimitRange)
            {
                return TGT;
            }

            // Reached only when a comparison fails both ways, as with a NaN value while some
            // warning, control or specification limit is non-blank; the result is a new object
            // with the default colour, not one held in _limits.
            return new QWLimitWrapper("DEFAULT", false);   
        }

        /// <summary>
        /// Walks outward from the target: warning, then control, then specification limit, giving
        /// null when all three are blank; the upper version below mirrors it.
        /// </summary>
        private QWLimitWrapper GetClosestLowerLimit()
        {
            if (LWL.Type != QWLimitTypes.Blank)
                return LWL;
            if (LCL.Type != QWLimitTypes.Blank)
                return LCL;
            if (LSL.Type != QWLimitTypes.Blank)
                return LSL;
            return null;
        }

        private QWLimitWrapper GetClosestUpperLimit()
        {
            if (UWL.Type != QWLimitTypes.Blank)
                return UWL;
            if (UCL.Type != QWLimitTypes.Blank)
                return UCL;
            if (USL.Type != QWLimitTypes.Blank)
                return USL;
            return null;
        }


        /// <summary>
        /// One object per limit name for the collection's lifetime; only USL and LSL are built to
        /// turn Blank in x-bar mode.
        /// </summary>
        private readonly Dictionary<string, QWLimitWrapper> _limits = new Dictionary<string, QWLimitWrapper>
        {
            { "USL", new QWLimitWrapper("USL", Color.White, true) },
            { "UCL", new QWLimitWrapper("UCL", Color.Salmon, false) },
            { "UWL", new QWLimitWrapper("UWL", Color.Yellow, false) },
            { "TGT", new QWLimitWrapper("TGT", Color.Chartreuse, false) },
            { "LWL", new QWLimitWrapper("LWL", Color.Yellow, false) },
            { "LCL", new QWLimitWrapper("LCL", Color.Salmon, false) },
            { "LSL", new QWLimitWrapper("LSL", Color.White, true) },
        };
        private bool _limitsAreXBarCalculated;
    }

    public class QWDataFieldFormats
    {
        /// <summary>
        /// Each entry is a format name followed by "[", as codes open inside a format string; the
        /// names come from computed static getters, so they exist when this initializer runs.
        /// </summary>
        private static readonly string[] _supportedFormatStrings = new string[]
        {
            $"{CheckBoxFormatString}[",
            $"{DateFormatString}[",
            $"{TimeFormatString}[",
            $"{FormatFormatString}[",
            $"{FileNameFormatString}["
        };

        public static string CheckBoxFormatString => "CHECKBOX";
        public static string DateFormatString => "DATE";
        public static string TimeFormatString => "TIME";
        public static string FormatFormatString => "FORMAT";
        public static string FileNameFormatString => "FILENAME";

        private static string GetFormatString(string formatString, string formatType)
        {
            // The IndexOf test skips the regex when the code is absent. The lazy pattern stops at
            // the first "]", so "DATE[dd/MM/yyyy] TIME[HH:mm]" gives "dd/MM/yyyy" for DATE and
            // "HH:mm" for TIME. Case is ignored throughout, and a code with no closing bracket
            // gives empty.
            if (string.IsNullOrEmpty(formatString) || formatString.IndexOf($"{formatType}[", StringComparison.OrdinalIgnoreCase) < 0)
            {
                return string.Empty;
            }

            var match = System.Text.RegularExpressions.Regex.Match(formatString, $"{System.Text.RegularExpressions.Regex.Escape(formatType)}\\[(.*?)\\]", System.Text.RegularExpressions.RegexOptions.IgnoreCase);
            if (match.Success)
            {
                return match.Groups[1].Value;
            }

            return string.Empty;
        }

        /// <summary>
        /// Per-instance values, all starting empty; CHECKBOX.TRUE and CHECKBOX.FALSE hold the two
        /// checkbox values next to the CHECKBOX format itself.
        /// </summary>
        private readonly Dictionary<string, string> _formats = new Dictionary<string, string>
        {
            {CheckBoxFormatString, "" },
            { $"{CheckBoxFormatString}.TRUE", "" },
            { $"{CheckBoxFormatString}.FALSE", "" },
            { DateFormatString, "" },
            { TimeFormatString, "" },
            { FormatFormatString, "" },
            { FileNameFormatString, "" }
        };

        public static string GetCheckBoxFormat(string formatString)
        {
            return GetFormatString(formatString, CheckBoxFormatString);
        }

        public static string GetDateFormat(string formatString)
        {
            return GetFormatString(formatString, DateFormatString);
        }

        public static string GetTimeFormat(string formatString)
        {
            return GetFormatString(formatString, TimeFormatString);
        }

        public static string GetFormatFormat(string formatString)
        {
            return GetFormatString(formatString, FormatFormatString);
        }

        public static string GetFileNameFormat(string formatString)
        {
            return GetFormatString(formatString, FileNameFormatString);
        }

        public static bool HasSupportedFormat(string formatString)
        {
            // Finds a code anywhere in the string, ignoring case, and needs no closing bracket, so
            // "x date[" counts as supported.
            return !string.IsNullOrEmpty(formatString) && _supportedFormatStrings.Any(format => formatString.IndexOf(format, StringComparison.OrdinalIgnoreCase) > -1);
        }

        public bool HasFormat()
        {
            // False on a fresh instance, since every entry starts empty.
            return _formats.Any(format => !string.IsNullOrEmpty(format.Value));
        }

        public string GetFormat(string formatName)
        {
            // Upper-cases the name because the dictionary compares case-sensitively, so
            // "checkbox.true" reads CheckBoxTrueValue; unknown names give empty instead of
            // throwing.
            if (_formats.TryGetValue(formatName.ToUpper(), out string format) == false)
            {
                return string.Empty;
            }

            return format;
        }

        public string CheckBoxTrueValue
        {
            get => _formats[$"{CheckBoxFormatString}.TRUE"];
            set => _formats[$"{CheckBoxFormatString}.TRUE"] = value;
        }

        public string CheckBoxFalseValue
        {
            get => _formats[$"{CheckBoxFormatString}.FALSE"];
            set => _formats[$"{CheckBoxFormatString}.FALSE"] = value;
        }

        public string CheckBoxFormat
        {
            get => _formats[CheckBoxFormatString];
            set => _formats[CheckBoxFormatString] = value;
        }

        public string DateFormat
        {
            get => _formats[DateFormatString];
            set => _formats[DateFormatString] = value;
        }

        public string TimeFormat
        {
            get => _formats[TimeFormatString];
            set => _formats[TimeFormatString] = value;
        }

        public string FormatFormat
        {
            get => _formats[FormatFormatString];
            set => _formats[FormatFormatString] = value;
        }

        public string FileNameFormat
        {
            get => _formats[FileNameFormatString];
            set => _formats[FileNameFormatString] = value;
        }
    }
}
