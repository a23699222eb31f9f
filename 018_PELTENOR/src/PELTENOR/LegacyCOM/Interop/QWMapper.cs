using PELTENOR.LegacyCOM.Interop.QWRep60;
using System;
using System.Linq;
using System.Text;
using System.Windows.Forms;

namespace PELTENOR.LegacyCOM.Interop
{
    /// <summary>
    /// Extension methods to map between CW API legacy QualWare objects and managed QWRep60 objects.
    /// </summary>
    public static class QWMapper
    {
        #region Access objects

        /// <summary>
        /// Map from a QW Access transaction information object to the user information string encoded into a transaction.
        /// The entries encoded into the transaction user information depend on the QW user, the view the user was working in
        /// at the time, and whether the transaction operated under administrator override.
        /// </summary>
        /// <param name="transactionInfo">The QW Access transaction information object.</param>
        /// <returns>The user information string for a QW Access transaction.</returns>
        public static string ToTransactionInformationString(this QWAccess60.QWTransactionInformation transactionInfo)
        {
            // A null object yields an empty string, not null, so callers can store the result
            // directly.
            if (transactionInfo == null) return string.Empty;
            var userInfo = new StringBuilder();
            // Example: user "jdoe" in view "Main" number 3 with override user "admin" gives
            // "jdoe|View:Main.V3|Override:admin".
            userInfo.Append(transactionInfo.UserName);
            if (!string.IsNullOrWhiteSpace(transactionInfo.ViewName))
            {
                userInfo.Append("|View:");
                userInfo.Append(transactionInfo.ViewName);
                // A view number of -1 or below leaves out the ".V" suffix, while the view name is
                // still written.
                if (transactionInfo.ViewNo > -1)
                {
                    userInfo.Append(".V");
                    userInfo.Append(transactionInfo.ViewNo);
                }
            }
            // The override entry is written independently of the view entry, so it can follow the
            // user name directly, as in "jdoe|Override:admin".
            if (!string.IsNullOrWhiteSpace(transactionInfo.AdminOverrideUserName))
            {
                userInfo.Append("|Override:");
                userInfo.Append(transactionInfo.AdminOverrideUserName);
            }
            return userInfo.ToString();
        }

        /// <summary>
        /// Map a QW action type to the corresponding QW legacy database transaction string.
        /// </summary>
        /// <param name="actionType">The QW action type.</param>
        /// <returns>The legacy transaction string.</returns>
        public static string ToActionCode(this QWAccess60.QWActionTypes actionType)
        {
            // Update maps to "E" rather than "U"; each code is a single letter stored in the
            // legacy transaction data.
            switch (actionType)
            {
                case QWAccess60.QWActionTypes.Add:
                    return "A";

                case QWAccess60.QWActionTypes.Delete:
                    return "D";

                case QWAccess60.QWActionTypes.Update:
                    return "E";

                case QWAccess60.QWActionTypes.Insert:
                    return "I";

                case QWAccess60.QWActionTypes.Copy:
                    return "C";

                case QWAccess60.QWActionTypes.Recalculate:
                    return "R";

                default:
                    // Any action type without a legacy code is rejected here instead of writing an
                    // unknown code.
                    throw new ArgumentException($"Invalid action type: {actionType}", nameof(actionType));
            }
        }

        #endregion Access objects

        #region Report objects

        /// <summary>
        /// Map from a QW view information object to a QW view information wrapper, suitable to ensure that QWRep60 C# code
        /// may freely interact with the view information object instance without risk of a breaking COM interop object disconnect error.
        /// </summary>
        /// <param name="viewInfo">The QW view information object.</param>
        /// <returns>A defined QW view information wrapper wherein all legacy property values and call-results have been copied to managed
        /// classes and types, and which wrapper object functions intrinsically like a natively-compiled .NET managed object.</returns>
        public static QWViewInfoWrapper ToQWViewInfoWrapper(this QWaccess60.View viewInfo)
        {
            // A null view yields an empty wrapper so callers never have to test for null.
            if (viewInfo == null) return new QWViewInfoWrapper();

            return new QWViewInfoWrapper
            {
                Name = viewInfo.Name,
                No = viewInfo.No
            };
        }

        #region Field Format Mapping

        /// <summary>
        /// Map from a report data field wrapper to a resolved, interpreted update transaction set of data field formatting options.
        /// Such options may be stated directly by the field, or may be inferred by the combination of custom format string and the field type.
        /// </summary>
        /// <param name="field">The managed data field wrapper containing format and type attributes of the data field.</param>
        /// <returns>An instance of the data field format options object, initialized with the resolved format options of the data field.</returns>
        public static QWDataFieldFormats ToQWDataFieldFormats(this QWDataFieldWrapper field)
        {
            // A null field yields default format options rather than throwing.
            if (field == null)
                return new QWDataFieldFormats();

            var mapper = new QWFieldFormatMapper(field);
            return mapper.Map();
        }

        #endregion Field Format Mapping

        #region Data Retrieval Select Filters

        /// <summary>
        /// Maps a QW Access filter data entry to a managed data retrieval query filter entry.
        /// </summary>
        /// <param name="filterData">The QW Access filter data entry object to map.</param>
        /// <returns>An instance of the QW filter wrapper object, appropriate mapping of the filter data entry.</returns>
        public static QWFilterEntryWrapper ToQWFilterEntryWrapper(this QWaccess60.FilterData filterData)
        {
            // A null entry yields a default filter entry rather than throwing.
            if (filterData == null) return new QWFilterEntryWrapper();
            return new QWFilterEntryWrapper
            {
                AndOr = (QWFilterLogicalOperators)filterData.AndOr,
                FieldNo = filterData.FieldNo,
                Condition = filterData.Condition,
                Value = filterData.value,
                GroupStart = filterData.ParBeg == "(",
                GroupEnd = filterData.ParEnd == ")"
            };
        }

        /// <summary>
        /// Maps a Query builder filter data object to the QW legacy API filter type.
        /// </summary>
        /// <param name="whereType">The Query Wizard static QWSelect object which defines a filter entry.</param>
        /// <returns>An instance of the QW filter wrapper object, appropriate mapping of the filter data entry.</returns>
        public static QWFilterEntryWrapper ToQWFilterEntryWrapper(this QWSelect60.WhereType whereType)
        {
            // A null entry yields a default filter entry rather than throwing.
            if (whereType == null) return new QWFilterEntryWrapper();
            return new QWFilterEntryWrapper
            {
                AndOr = (QWFilterLogicalOperators)whereType.AndOr,
                FieldNo = whereType.Variable,
                Condition = whereType.Condition,
                Value = whereType.Value,
                GroupStart = whereType.Par1 == "(",
                GroupEnd = whereType.Par2 == ")"
            };
        }

        #endregion Data Retrieval Select Filters

        /// <summary>
        /// Maps a Query Wizard query result field to a QW legacy automation report data field object.
        /// </summary>
        /// <param name="source">The source result field from a Query Wizard query.</param>
        /// <param name="fieldIndex">Numeric index of the data retrieval result field.</param>
        /// <returns>An instance of a QW data field wrapper configured to match the properties of the result field.</returns>
        public static QWDataFieldWrapper ToQWDataFieldWrapper(this QWSelect60.ResultFieldType source, int fieldIndex)
        {
            // the result field type contains a QW field object.
            var mapped = ToQWDataFieldWrapper(source.QWfield);
            // The result position replaces the field's own variable number, while the raw field
            // number becomes the application variable number; both overwrite what the base mapping
            // set.
            mapped.VariableNo = fieldIndex;
            mapped.ApplicationVariableNo = source.RawField;
            mapped.Statistic = source.Statistic;
            return mapped;
        }

        /// <summary>
        /// Maps a QW legacy data field object to a helper data field wrapper object to mediate automation between .NET C# classes.
        /// </summary>
        /// <param name="source">The source QW legacy automation data field object to wrap.</param>
        /// <returns>An instance of a QW data field wrapper configured to match the attributes of the source data field.</returns>
        public static QWDataFieldWrapper ToQWDataFieldWrapper(this QWaccess60.Field source)
        {
            // No null check: a null source throws when its first property is read.
            var mapped = new QWDataFieldWrapper
            {
                Name = source.Name,
                Required = source.Required,
                Type = ToQWDataFieldType(source.FieldType),
                FormatString = source.FormatString,
                VariableNo = source.VariableNo,
                ApplicationVariableNo = source.VariableNo,
                RangeApplicationVariableNo = source.Range,
                Units = source.Units,
                Sample = source.Sample,
                Decimals = source.Decimals,
                UpperCase = ((!String.IsNullOrEmpty(source.UpperCase)) && (source.UpperCase.ToUpper() == "Y")),
                MaxValue = source.Maximum,
                MinValue = source.Minimum,
                MaxLength = source.Length,
                HelpFile = source.HelpFile,
                Popup = source.ToQWPopupDataWrapper(),
                InputFile = source.InputFile,
                OutputFile = source.OutputFile,
                AvgCount = source.AvgCount,
                Calculation = source.Calculation
            };

            // The object interface exposes a "properties" operation, and properties can be
            // reported for an object. The COM object must copy the property values out of COM managed space.
            foreach (QWaccess60.PropertyEntry property in source.Properties)
            {
                // Only the first entry for a given name is kept; Dictionary.Add would throw on a
                // duplicate key.
                if (!mapped.Properties.ContainsKey(property.Name))
                {
                    mapped.Properties.Add(property.Name, property.value);
                }
                // Released on every iteration, whether or not the entry was added, so the loop
                // never leaves a live COM reference behind.
                LegacyCOMUtils.SafeReleaseComObject(property, "Property");
            }

            // data field limits are attributes of the field.
            mapped.Limits.USL.Value = source.USL;
            mapped.Limits.USL.Type = ToQWLimitType(source.USLflag);
            mapped.Limits.USL.CalculatedValue = 0;
            mapped.Limits.USL.CalculatedXBarValue = 0;

            mapped.Limits.UCL.Value = source.UCL;
            mapped.Limits.UCL.Type = ToQWLimitType(source.UCLflag);
            mapped.Limits.UCL.CalculatedValue = 0;
            mapped.Limits.UCL.CalculatedXBarValue = 0;


            mapped.Limits.UWL.Value = source.UWL;
            mapped.Limits.UWL.Type = ToQWLimitType(source.UWLflag);
            mapped.Limits.UWL.CalculatedValue = 0;
            mapped.Limits.UWL.CalculatedXBarValue = 0;


            mapped.Limits.TGT.Value = source.TGT;
            mapped.Limits.TGT.Type = ToQWLimitType(source.TGTflag);
            mapped.Limits.TGT.CalculatedValue = 0;
            mapped.Limits.TGT.CalculatedXBarValue = 0;

            mapped.Limits.LWL.Value = source.LWL;
            mapped.Limits.LWL.Type = ToQWLimitType(source.LWLflag);
            mapped.Limits.LWL.CalculatedValue = 0;
            mapped.Limits.LWL.CalculatedXBarValue = 0;

            mapped.Limits.LCL.Value = source.LCL;
            mapped.Limits.LCL.Type = ToQWLimitType(source.LCLflag);
            mapped.Limits.LCL.CalculatedValue = 0;
            mapped.Limits.LCL.CalculatedXBarValue = 0;

            mapped.Limits.LSL.Value = source.LSL;
            mapped.Limits.LSL.Type = ToQWLimitType(source.LSLflag);
            mapped.Limits.LSL.CalculatedValue = 0;
            mapped.Limits.LSL.CalculatedXBarValue = 0;

            return mapped;
        }

        #endregion Report objects

        #region Report objects

        /// <summary>
        /// Maps a data field that belongs to a QWDataSelection to a QW legacy automation data field object.
        /// </summary>
        /// <param name="source">The source data field which also contains limit selection data.</param>
        /// <returns>An instance of a QW data field wrapper configured to match the properties of the source data field.</returns>
        public static QWDataFieldWrapper ToQWDataFieldWrapper(this QwRep60.QWDataField source)
        {
            var mapped = new QWDataFieldWrapper
            {
                Name = source.FieldName,
                Required = source.Required,
                Type = source.FieldType.ToQWDataFieldType(),
                ApplicationVariableNo = source.VariableNo,
                VariableNo = source.Index,
                RangeApplicationVariableNo = source.Range,
                Units = source.Units,
                FormatString = source.FormatString,
                Sample = source.Sample,
                Decimals = source.Decimals,
                UpperCase = ((!String.IsNullOrEmpty(source.UpperCase)) && (source.UpperCase.ToUpper() == "Y")),
                MaxValue = source.MaximumValue,
                MinValue = source.MinimumValue,
                MaxLength = source.Length,
                HelpFile = source.HelpFile,
                Popup = source.ToQWPopupDataWrapper(),
                InputFile = source.InputFile,
                OutputFile = source.OutputFile,
                AvgCount = source.AvgCount,
                Calculation = source.Calculation
            };

            // Property values are copied into a managed dictionary so the wrapper keeps no
            // reference into COM space; when a name repeats, the first value wins and later
            // duplicates are dropped instead of throwing.
            foreach (QwRep60.PropertyEntry property in source.Properties)
            {
                if (!mapped.Properties.ContainsKey(property.Name))
                {
                    mapped.Properties.Add(property.Name, property.Value);
                }
                // Each property entry is released as soon as its value is copied, including
                // skipped duplicates, so no COM reference outlives the loop.
                LegacyCOMUtils.SafeReleaseComObject(property, "Property");
            }

            // data field Limits are attribute of the field but calculated limits are accessed as an attribute of the data selection
            var isXBarRange = (mapped.CalculationType == QWRep60.QWCalculationTypes.XBar);
            mapped.Limits.LimitsAreXBarCalculated = isXBarRange;
            mapped.Limits.USL.Value = source.Limits.USL;
            mapped.Limits.USL.Type = source.Limits.USLType.ToQWLimitType();
            // Calculated limit values are read from the third data selection (index 2), and only
            // when the legacy limit type is calculated; any other type stores 0 so a fixed or
            // blank limit never carries a stale calculated number.
            mapped.Limits.USL.CalculatedValue = source.Limits.USLType == QwRep60.QwLimitType.QWLT_CALCULATED ? source.Selections[2].CalculatedLimits.USL : 0;
            mapped.Limits.USL.CalculatedXBarValue = 0;

            mapped.Limits.UCL.Value = source.Limits.UCL;
            mapped.Limits.UCL.Type = source.Limits.UCLType.ToQWLimitType();
            mapped.Limits.UCL.CalculatedValue = source.Limits.UCLType == QwRep60.QwLimitType.QWLT_CALCULATED ? source.Selections[2].CalculatedLimits.UCL : 0;
            // XBar control chart values are copied for UCL, UWL, TGT, LWL and LCL only when the
            // field's calculation is an XBar expression; the specification limits USL and LSL
            // always get 0 here.
            mapped.Limits.UCL.CalculatedXBarValue = isXBarRange ? source.Selections[2].ControlChartLimits.UCL : 0;

            mapped.Limits.UWL.Value = source.Limits.UWL;
            mapped.Limits.UWL.Type = source.Limits.UWLType.ToQWLimitType();
            mapped.Limits.UWL.CalculatedValue = source.Limits.UWLType == QwRep60.QwLimitType.QWLT_CALCULATED ? source.Selections[2].CalculatedLimits.UWL : 0;
            mapped.Limits.UWL.CalculatedXBarValue = isXBarRange ? source.Selections[2].ControlChartLimits.UWL : 0;

            mapped.Limits.TGT.Value = source.Limits.TGT;
            mapped.Limits.TGT.Type = source.Limits.TGTType.ToQWLimitType();
            mapped.Limits.TGT.CalculatedValue = source.Limits.TGTType == QwRep60.QwLimitType.QWLT_CALCULATED ? source.Selections[2].CalculatedLimits.TGT : 0;
            mapped.Limits.TGT.CalculatedXBarValue = isXBarRange ? source.Selections[2].ControlChartLimits.TGT : 0;

            mapped.Limits.LWL.Value = source.Limits.LWL;
            mapped.Limits.LWL.Type = source.Limits.LWLType.ToQWLimitType();
            mapped.Limits.LWL.CalculatedValue = source.Limits.LWLType == QwRep60.QwLimitType.QWLT_CALCULATED ? source.Selections[2].CalculatedLimits.LWL : 0;
            mapped.Limits.LWL.CalculatedXBarValue = isXBarRange ? source.Selections[2].ControlChartLimits.LWL : 0;

            mapped.Limits.LCL.Value = source.Limits.LCL;
            mapped.Limits.LCL.Type = source.Limits.LCLType.ToQWLimitType();
            mapped.Limits.LCL.CalculatedValue = source.Limits.LCLType == QwRep60.QwLimitType.QWLT_CALCULATED ? source.Selections[2].CalculatedLimits.LCL : 0;
            mapped.Limits.LCL.CalculatedXBarValue = isXBarRange ? source.Selections[2].ControlChartLimits.LCL : 0;

            mapped.Limits.LSL.Value = source.Limits.LSL;
            mapped.Limits.LSL.Type = source.Limits.LSLType.ToQWLimitType();
            mapped.Limits.LSL.CalculatedValue = source.Limits.LSLType == QwRep60.QwLimitType.QWLT_CALCULATED ? source.Selections[2].CalculatedLimits.LSL : 0;
            // Specification limits have no XBar counterpart, so the XBar value stays 0 whatever
            // the calculation type.
            mapped.Limits.LSL.CalculatedXBarValue = 0;

            return mapped;
        }

        /// <summary>
        /// Maps a report data field from the QW legacy automation API to a managed data field popup wrapper.
        /// </summary>
        /// <param name="source">The source report data field object which may configure the field to be a popup field.</param>
        /// <returns>Popup properties of the data field, or else an instance of the default (all-zero) popup wrapper data if the
        /// source field is not a popup field.</returns>
        public static QWPopupDataWrapper ToQWPopupDataWrapper(this QwRep60.QWDataField source)
        {
            // A field with no popup file returns the default wrapper, so a popup wrapper is never
            // null.
            return ((source == null) || (source.Popup == null)) ? new QWPopupDataWrapper() :
                new QWPopupDataWrapper
                {
                    File = source.Popup,
                    LevelKey = source.KeyID,
                    DisplayPopupFieldNo = source.CompData,
                    LookupVariableNo = source.Lookup
                };
        }

        #endregion Report objects

        #region Data Access objects

        /// <summary>
        /// Maps a data access field from the QW legacy automation API to a managed data field popup wrapper.
        /// Fields which are not popup fields return a default popup wrapper.
        /// </summary>
        /// <param name="source">The source data access field object which may configure the field to be a popup field.</param>
        /// <returns>Popup properties of the data field.</returns>
        public static QWPopupDataWrapper ToQWPopupDataWrapper(this QWaccess60.Field source)
        {
            // Same rule as the report field overload: no popup file means a default wrapper.
            return ((source == null) || (source.Popup == null)) ? new QWPopupDataWrapper() :
                new QWPopupDataWrapper
                {
                    File = source.Popup,
                    LevelKey = source.KeyID,
                    DisplayPopupFieldNo = source.CompData,
                    LookupVariableNo = source.Lookup
                };
        }

        #endregion Data Access objects

        #region Enum mappers

        /// <summary>
        /// Maps string values to the corresponding QW limit type, which defines how the limit value is interpreted or computed.
        /// </summary>
        /// <param name="limitType">The string value of the limit type. Permitted values are "B", "C" and "F"</param>
        /// <returns>An enumeration value from the corresponding report data limit type.</returns>
        public static QWLimitTypes ToQWLimitType(this string limitType)
        {
            // Matching ignores case; null, empty and unknown codes all fall back to Blank instead
            // of throwing.
            return String.IsNullOrEmpty(limitType) ? QWLimitTypes.Blank : (limitType.ToUpperInvariant()) switch
            {
                "B" => QWLimitTypes.Blank,
                "C" => QWLimitTypes.Calculated,
                "F" => QWLimitTypes.Fixed,
                _ => QWLimitTypes.Blank,
            };
        }

        /// <summary>
        /// Maps QW legacy report automation enumeration values for data field limit types to the corresponding managed
        /// data field limit type enumeration values.
        /// </summary>
        /// <param name="limitType">The legacy limit type.</param>
        /// <returns>An enumeration value from the corresponding report data limit type.</returns>
        public static QWLimitTypes ToQWLimitType(this QwRep60.QwLimitType limitType)
        {
            // Unknown legacy values fall back to Blank, matching the string overload.
            return limitType switch
            {
                QwRep60.QwLimitType.QWLT_BLANK => QWLimitTypes.Blank,
                QwRep60.QwLimitType.QWLT_CALCULATED => QWLimitTypes.Calculated,
                QwRep60.QwLimitType.QWLT_FIXED => QWLimitTypes.Fixed,
                _ => QWLimitTypes.Blank,
            };
        }

        /// <summary>
        /// Maps a string value to the corresponding data field type used by the QW report automation library.
        /// </summary>
        /// <param name="dataType">The string value of the data field type. Permitted values are "P", "T", "D", "L", "N", "A", "C" and "R"</param>
        /// <returns>An enumeration value from the corresponding report data field type.</returns>
        public static QWDataFieldTypes ToQWDataFieldType(this string dataType)
        {
            // Matching ignores case; null, empty and unknown codes all fall back to Text.
            return String.IsNullOrEmpty(dataType) ? QWDataFieldTypes.Text : (dataType.ToUpperInvariant()) switch
            {
                "P" => QWDataFieldTypes.Popup,
                "T" => QWDataFieldTypes.Text,
                "D" => QWDataFieldTypes.DateTime,
                "L" => QWDataFieldTypes.Lookup,
                "N" => QWDataFieldTypes.Numeric,
                "A" => QWDataFieldTypes.Average,
                "C" => QWDataFieldTypes.Calculated,
                "R" => QWDataFieldTypes.Range,
                _ => QWDataFieldTypes.Text,
            };
        }

        /// <summary>
        /// Maps QW legacy report data field types to the corresponding managed QW data field type enumeration values.
        /// </summary>
        /// <param name="dataType">The data type enumeration for a QW field type.</param>
        /// <returns>An enumeration value from the corresponding report data field type.</returns>
        public static QWDataFieldTypes ToQWDataFieldType(this QwRep60.qwFieldTypes dataType)
        {
            // Unknown legacy field types fall back to Text, matching the string overload.
            return dataType switch
            {
                QwRep60.qwFieldTypes.qwPopup => QWDataFieldTypes.Popup,
                QwRep60.qwFieldTypes.qwText => QWDataFieldTypes.Text,
                QwRep60.qwFieldTypes.qwDateTime => QWDataFieldTypes.DateTime,
                QwRep60.qwFieldTypes.qwLookup => QWDataFieldTypes.Lookup,
                QwRep60.qwFieldTypes.qwNumeric => QWDataFieldTypes.Numeric,
                QwRep60.qwFieldTypes.qwAverage => QWDataFieldTypes.Average,
                QwRep60.qwFieldTypes.qwCalculated => QWDataFieldTypes.Calculated,
                QwRep60.qwFieldTypes.qwRange => QWDataFieldTypes.Range,
                _ => QWDataFieldTypes.Text
            };
        }


        /// <summary>
        /// Maps a string expression of a data field calculation to a report data field calculation type enumeration value.
        /// </summary>
        /// <param name="calculationExpression">A calculation expression string.</param>
        /// <returns>A report data field calculation type (none is the default).</returns>
        public static QWCalculationTypes ToQWCalculationType(this string calculationExpression)
        {
            if (String.IsNullOrEmpty(calculationExpression))
                return QWCalculationTypes.None;

            // Upper-casing and trimming first makes "  @xbar[...]" match the XBar prefix.
            calculationExpression = calculationExpression.ToUpperInvariant().Trim();

            // Only the prefix is checked; the rest of the expression is not validated.
            if (calculationExpression.StartsWith("@XBAR["))
                return QWCalculationTypes.XBar;

            if (calculationExpression.StartsWith("@POP["))
                return QWCalculationTypes.Pop;

            // Any non-empty expression without a known prefix counts as a general expression,
            // never None.
            return QWCalculationTypes.Expression;
        }

        #endregion Enum mappers
    }
}
