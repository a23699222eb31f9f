/*
 * Turns numbers and numeric text into display strings according to a Numeric DocumentFieldFormat,
 * and converts those settings to and from the semicolon-separated token string. An instance comes
 * either from parsed tokens, where a null result for non-numeric tokens lets the caller try other
 * formatters, or straight from a descriptor. The string FormatValue parses the input with the
 * descriptor's culture and hands the number to the double overload. That overload dispatches on
 * FormatType to one helper per style, and every helper except the scientific one ends in
 * ApplyLeadingZeros.
 */
using System;
using System.Globalization;

namespace PELTENOR.DocComposer
{
    /// <summary>
    /// Formats document field values using numeric semantics.
    /// Supports decimal, percentage, scientific and significant-figure formats,
    /// with regional culture applied for separators and number groups.
    /// </summary>
    public sealed class DocumentFieldNumericFormatter : IDocumentFieldFormatter
    {
        /// <summary>
        /// Token names and values shared by ToFormatString and FromDocumentFieldFormatTokens.
        /// Changing one side alone breaks round-tripping of strings already stored.
        /// </summary>
        private const string TOKEN_TYPE = "T";
        private const string TOKEN_TYPE_NUMERIC = "N";
        private const string TOKEN_FORMAT_TYPE = "FT";
        private const string TOKEN_FORMAT_TYPE_DECIMAL = "D";
        private const string TOKEN_FORMAT_TYPE_PERCENTAGE = "P";
        private const string TOKEN_FORMAT_TYPE_SCIENTIFIC = "S";
        /// <summary>
        /// Significant figures are stored under "F" because "S" is already taken by scientific.
        /// </summary>
        private const string TOKEN_FORMAT_TYPE_SIGNIFICANT = "F";
        private const string TOKEN_DECIMAL_PLACES = "DP";
        private const string TOKEN_THOUSAND_SEPARATOR = "TS";
        private const string TOKEN_LEADING_ZEROS = "LZ";
        private const string TOKEN_REGIONAL_SETTINGS = "RS";
        private const string TOKEN_MISSING_VALUE = "MV";

        /// <summary>
        /// Max decimals the .NET formatter supports for rounding.
        /// </summary>
        public const int MAX_DECIMAL_DOUBLE_ROUNDING = 15;

        /// <summary>
        /// Holds the descriptor reference passed to the constructor and reads it on every call, so
        /// later changes to that object affect output.
        /// </summary>
        private readonly DocumentFieldFormat _format;

        /// <summary>
        /// Creates a numeric formatter from a parsed token collection.
        /// </summary>
        /// <param name="tokens">Parsed format tokens.</param>
        /// <returns>Numeric formatter or null when tokens are not for numeric.</returns>
        public static IDocumentFieldFormatter FromDocumentFieldFormatTokens(DocumentFieldFormatTokens tokens)
        {
            if (tokens == null)
            {
                return null;
            }

            // Exact, case-sensitive match: a missing type or "n" yields null, so the caller's
            // chain moves on to the date, time and text formatters.
            if (tokens.GetTokenValue(TOKEN_TYPE) != TOKEN_TYPE_NUMERIC)
            {
                return null;
            }

            // Type is forced to Numeric so the constructor check passes. A missing or unknown FT
            // becomes Decimal, and TS or LZ values other than "1"/"0" become null.
            var result = new DocumentFieldFormat
            {
                Type = DocumentFieldType.Numeric,
                FormatType = ParseFormatType(tokens.GetTokenValue(TOKEN_FORMAT_TYPE)),
                ThousandSeparator = tokens.GetBoolTokenValue(TOKEN_THOUSAND_SEPARATOR),
                LeadingZeros = tokens.GetBoolTokenValue(TOKEN_LEADING_ZEROS),
                RegionalSettings = tokens.GetTokenValue(TOKEN_REGIONAL_SETTINGS),
                MissingValue = tokens.GetTokenValue(TOKEN_MISSING_VALUE)
            };

            var decimalsValue = tokens.GetTokenValue(TOKEN_DECIMAL_PLACES);
            // A DP value that is not an integer leaves Decimals at its default 0, and a negative
            // one is clamped, so "DP:-3" gives 0.
            if (decimalsValue != null && int.TryParse(decimalsValue, out var decimals))
            {
                result.Decimals = decimals < 0 ? 0 : decimals;
            }

            return new DocumentFieldNumericFormatter(result);
        }

        /// <summary>
        /// Creates a numeric formatter from a validated numeric format.
        /// </summary>
        /// <param name="format">Numeric format definition.</param>
        public DocumentFieldNumericFormatter(DocumentFieldFormat format)
        {
            if (format == null)
            {
                throw new ArgumentNullException(nameof(format));
            }

            if (format.Type != DocumentFieldType.Numeric)
            {
                throw new ArgumentException("The provided format is not a numeric format.", nameof(format));
            }

            _format = format;
        }

        /// <summary>
        /// Formats a string value as numeric before applying format rules.
        /// Returns MissingValue when the value is empty.
        /// </summary>
        /// <param name="value">Input value.</param>
        /// <param name="outputWidth">Optional output width for leading zeros.</param>
        /// <returns>Formatted numeric text.</returns>
        public string FormatValue(string value, int? outputWidth = null)
        {
            // Null or whitespace input returns MissingValue when one is set, otherwise the input
            // itself, which may be null.
            if (string.IsNullOrWhiteSpace(value))
            {
                return string.IsNullOrWhiteSpace(_format.MissingValue) ? value : _format.MissingValue;
            }

            // CultureInfo.GetCultureInfo throws CultureNotFoundException for an unknown
            // RegionalSettings name, so a bad name fails here rather than falling back.
            var culture = _format.GetCultureFromRegionalSettings();
            // No currency or parentheses styles are allowed, so "$5" or "(5)" fail to parse. With
            // en-US, "1,234.5" parses as 1234.5.
            if (!double.TryParse(value,
                    NumberStyles.AllowLeadingWhite | NumberStyles.AllowTrailingWhite |
                    NumberStyles.AllowLeadingSign | NumberStyles.AllowDecimalPoint |
                    NumberStyles.AllowThousands | NumberStyles.AllowExponent,
                    culture,
                    out var parsed))
            {
                // Unparseable text is returned unchanged, not replaced by MissingValue.
                return value;
            }

            return FormatValue(parsed, outputWidth);
        }

        /// <summary>
        /// Formats a double according to numeric format type and decimal settings:
        /// decimal, percentage, scientific or significant figures.
        /// </summary>
        /// <param name="doubleValue">Numeric value.</param>
        /// <param name="outputWidth">Optional output width for leading zeros.</param>
        /// <returns>Formatted numeric text.</returns>
        public string FormatValue(double doubleValue, int? outputWidth = null)
        {
            var culture = _format.GetCultureFromRegionalSettings();

            switch (_format.FormatType)
            {
                // A null FormatType formats as Decimal, matching the default that ParseFormatType
                // and GetFormatType apply.
                case null:
                case DocumentFieldFormatType.Decimal:
                    return FormatDouble(doubleValue, culture, outputWidth);
                case DocumentFieldFormatType.Percentage:
                    return FormatPercentage(doubleValue, culture, outputWidth);
                case DocumentFieldFormatType.Scientific:
                    // Scientific output ignores outputWidth, LeadingZeros and ThousandSeparator.
                    return FormatScientific(doubleValue, culture);
                case DocumentFieldFormatType.SignificantFigures:
                    return FormatSignificantFigures(doubleValue, culture, outputWidth);
                default:
                    // Reached for enum members that belong to text formatting, such as Uppercase,
                    // set on a numeric descriptor.
                    throw new ArgumentOutOfRangeException();
            }
        }

        private string FormatDouble(double value, CultureInfo culture, int? outputWidth)
        {
            var decimals = _format.Decimals < 0 ? 0 : _format.Decimals;
            // Rounding away from zero happens before formatting, so 2.5 with 0 decimals prints
            // "3". Math.Round rejects more than 15 digits, hence the cap, while the format string
            // still uses the full count and pads zeros beyond the 15th.
            value = Math.Round(value, Math.Min(decimals, MAX_DECIMAL_DOUBLE_ROUNDING), MidpointRounding.AwayFromZero);
            // "N" adds group separators and "F" does not. With en-US and 2 decimals, 1234.5 prints
            // "1,234.50" or "1234.50".
            var separator = _format.ThousandSeparator == true ? "N" : "F";
            var formatted = value.ToString(string.Format("{0}{1}", separator, decimals), culture);
            return ApplyLeadingZeros(formatted, culture, outputWidth);
        }

        private string FormatScientific(double value, CultureInfo culture)
        {
            var decimals = _format.Decimals < 0 ? 0 : _format.Decimals;
            // With en-US and Decimals 2, 12345 prints "1.23E+004".
            return value.ToString(string.Format("E{0}", decimals), culture);
        }

        private string FormatSignificantFigures(double value, CultureInfo culture, int? outputWidth)
        {
            // Zero has no logarithm, so it is printed directly with Decimals digits after the
            // point, e.g. Decimals 3 gives "0.000".
            if (value == 0d)
            {
                return ApplyLeadingZeros(0d.ToString(string.Format("F{0}", _format.Decimals), culture), culture, outputWidth);
            }

            var significantDigitsExponent = GetDecimalExponent(value);
            // Decimals is used as the count of significant figures, at least 1. For 1234.5 with
            // Decimals 2: exponent 3, so decimals = 2-3-1 = -2, rounded to 1200, printed "1200".
            // For 0.012345 with Decimals 3: exponent -2, so decimals = 4, printed "0.0123".
            var decimals = Math.Max(1, _format.Decimals) - significantDigitsExponent - 1;
            var rounded = RoundToSignificantFigures(value, decimals);
            var separator = _format.ThousandSeparator == true ? "N" : "F";
            // Negative decimals mean the rounding already happened left of the point, so the
            // format asks for zero fractional digits.
            var formatted = rounded.ToString(string.Format("{0}{1}", separator, Math.Max(0, decimals)), culture);
            return ApplyLeadingZeros(formatted, culture, outputWidth);
        }

        private string FormatPercentage(double value, CultureInfo culture, int? outputWidth)
        {
            var decimals = _format.Decimals;
            // "P" multiplies by 100, so the raw fraction is rounded at decimals+2 places. For
            // example, 0.12345 with 1 decimal becomes 0.123 and shows as 12.3 with the culture's
            // percent symbol.
            value = Math.Round(value, Math.Min(MAX_DECIMAL_DOUBLE_ROUNDING, decimals + 2), MidpointRounding.AwayFromZero);
            var formatted = value.ToString(string.Format("P{0}", decimals), culture);

            // "P" always groups digits, so the separators are stripped afterwards unless
            // ThousandSeparator is true.
            if (_format.ThousandSeparator != true)
            {
                formatted = formatted.Replace(culture.NumberFormat.NumberGroupSeparator, string.Empty);
            }

            return ApplyLeadingZeros(formatted, culture, outputWidth);
        }

        private static int GetDecimalExponent(double value)
        {
            var absoluteValue = Math.Abs(value);
            // Math.Log10 can land just beside an integer. The two loops correct the estimate so
            // that 10^exponent <= |value| < 10^(exponent+1), e.g. 999.9 gives 2 and 1000 gives 3.
            var exponent = (int)Math.Floor(Math.Log10(absoluteValue));

            while (absoluteValue < Math.Pow(10, exponent))
            {
                exponent--;
            }

            while (absoluteValue >= Math.Pow(10, exponent + 1))
            {
                exponent++;
            }

            return exponent;
        }

        private static double RoundToSignificantFigures(double value, int decimalPlaces)
        {
            // Zero or positive places use ordinary rounding, capped at 15 like FormatDouble.
            if (decimalPlaces >= 0)
            {
                return Math.Round(value, Math.Min(decimalPlaces, MAX_DECIMAL_DOUBLE_ROUNDING), MidpointRounding.AwayFromZero);
            }

            // Negative places round to tens, hundreds and so on: -2 gives scale 100, and 1234.5 /
            // 100 = 12.345 rounds to 12, giving 1200.
            var scale = 1d;
            for (var i = 0; i < -decimalPlaces; i++)
            {
                scale *= 10d;
            }

            return Math.Round(value / scale, 0, MidpointRounding.AwayFromZero) * scale;
        }

        private string ApplyLeadingZeros(string value, CultureInfo culture, int? outputWidth)
        {
            if (_format.LeadingZeros != true)
            {
                return value;
            }

            // The sign is split off so zeros go after it: "-42" with width 5 gives "-" + "0042" =
            // "-0042", and the sign counts toward the width.
            var isNegative = value.StartsWith(culture.NumberFormat.NegativeSign, StringComparison.Ordinal);
            var prefix = isNegative ? culture.NumberFormat.NegativeSign : string.Empty;
            var numberText = isNegative ? value.Substring(prefix.Length) : value;

            // Without a positive width nothing is padded. A width shorter than the text also
            // leaves it unchanged, and decimal and group separators count as characters, e.g.
            // "1.5" with width 5 gives "001.5".
            if (!outputWidth.HasValue || outputWidth.Value <= 0)
            {
                return value;
            }

            return prefix + numberText.PadLeft(Math.Max(0, outputWidth.Value - prefix.Length), '0');
        }

        /// <summary>
        /// Human-readable summary for UI display.
        /// </summary>
        /// <returns>String summary.</returns>
        public override string ToString()
        {
            // A null FormatType returns an empty summary even though values still format as
            // Decimal.
            switch (_format.FormatType)
            {
                case DocumentFieldFormatType.Decimal:
                    return "Decimals: " + _format.Decimals.ToString();
                case DocumentFieldFormatType.Percentage:
                    return "Percentage, # of decimals: " + _format.Decimals.ToString();
                case DocumentFieldFormatType.SignificantFigures:
                    return "Significant Figures: " + _format.Decimals.ToString();
                case DocumentFieldFormatType.Scientific:
                    return "Scientific Notation";
                default:
                    return string.Empty;
            }
        }

        /// <summary>
        /// Serializes numeric format settings into a format string.
        /// </summary>
        /// <returns>Serialized numeric format string.</returns>
        public string ToFormatString()
        {
            var tokens = new DocumentFieldFormatTokens();
            tokens.AddToken(TOKEN_TYPE, TOKEN_TYPE_NUMERIC);

            // A null FormatType is written as "D", so after a round trip it comes back as Decimal
            // rather than null.
            var formatType = GetFormatType(_format.FormatType);
            tokens.AddToken(TOKEN_FORMAT_TYPE, formatType);
            // Null booleans are omitted, so the unset, true and false states survive the round
            // trip.
            tokens.AddBooleanToken(TOKEN_THOUSAND_SEPARATOR, _format.ThousandSeparator);
            tokens.AddBooleanToken(TOKEN_LEADING_ZEROS, _format.LeadingZeros);
            tokens.AddToken(TOKEN_REGIONAL_SETTINGS, _format.RegionalSettings);
            tokens.AddToken(TOKEN_MISSING_VALUE, _format.MissingValue);
            // DP is always written, clamped at 0, even for scientific formats.
            tokens.AddToken(TOKEN_DECIMAL_PLACES, (_format.Decimals < 0 ? 0 : _format.Decimals).ToString());

            return tokens.ToString();
        }

        private static string GetFormatType(DocumentFieldFormatType? formatType)
        {
            if (!formatType.HasValue)
            {
                return TOKEN_FORMAT_TYPE_DECIMAL;
            }

            switch (formatType.Value)
            {
                case DocumentFieldFormatType.Decimal:
                    return TOKEN_FORMAT_TYPE_DECIMAL;
                case DocumentFieldFormatType.Percentage:
                    return TOKEN_FORMAT_TYPE_PERCENTAGE;
                case DocumentFieldFormatType.Scientific:
                    return TOKEN_FORMAT_TYPE_SCIENTIFIC;
                case DocumentFieldFormatType.SignificantFigures:
                    return TOKEN_FORMAT_TYPE_SIGNIFICANT;
                default:
                    return TOKEN_FORMAT_TYPE_DECIMAL;
            }
        }

        private static DocumentFieldFormatType? ParseFormatType(string value)
        {
            if (string.IsNullOrWhiteSpace(value))
            {
                return DocumentFieldFormatType.Decimal;
            }

            // Matching is trimmed and case-insensitive, so " p " means Percentage, unlike the
            // exact match on the type token.
            switch (value.Trim().ToUpperInvariant())
            {
                case TOKEN_FORMAT_TYPE_DECIMAL:
                    return DocumentFieldFormatType.Decimal;
                case TOKEN_FORMAT_TYPE_PERCENTAGE:
                    return DocumentFieldFormatType.Percentage;
                case TOKEN_FORMAT_TYPE_SCIENTIFIC:
                    return DocumentFieldFormatType.Scientific;
                case TOKEN_FORMAT_TYPE_SIGNIFICANT:
                    return DocumentFieldFormatType.SignificantFigures;
                default:
                    return DocumentFieldFormatType.Decimal;
            }
        }

        /// <summary>
        /// Converts the formatter settings into a field format descriptor.
        /// </summary>
        /// <returns>Field format descriptor.</returns>
        public DocumentFieldFormat ToDocumentFieldFormat()
        {
            // Returns a new descriptor with the same values, so edits to the result do not reach
            // this formatter.
            return new DocumentFieldFormat
            {
                Type = _format.Type,
                FormatType = _format.FormatType,
                Decimals = _format.Decimals,
                ThousandSeparator = _format.ThousandSeparator,
                LeadingZeros = _format.LeadingZeros,
                RegionalSettings = _format.RegionalSettings,
                MissingValue = _format.MissingValue
            };
        }
    }
}
