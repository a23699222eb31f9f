using System;

namespace PELTENOR.DocComposer
{
    /// <summary>
    /// Formats document field values using date semantics.
    /// Supports short ("d"), long ("D") and custom date format strings.
    /// Month tokens are case-sensitive: MM = month, mm = minute.
    /// </summary>
    public sealed class DocumentFieldDateFormatter : IDocumentFieldFormatter
    {
        private const string TOKEN_TYPE = "T";
        private const string TOKEN_TYPE_DATE = "D";
        private const string TOKEN_FORMAT = "F";
        private const string TOKEN_MISSING_VALUE = "MV";
        private const string TOKEN_REGIONAL_SETTINGS = "RS";

        private readonly DocumentFieldFormat _format;

        /// <summary>
        /// Creates a date formatter from a parsed token collection.
        /// </summary>
        /// <param name="tokens">Parsed format tokens.</param>
        /// <returns>Date formatter or null when tokens are not for dates.</returns>
        public static IDocumentFieldFormatter FromDocumentFieldFormatTokens(DocumentFieldFormatTokens tokens)
        {
            if (tokens == null)
            {
                return null;
            }

            // Date uses "T:D"; numeric and text use other type values, so each factory accepts
            // only its own token set.
            if (tokens.GetTokenValue(TOKEN_TYPE) != TOKEN_TYPE_DATE)
            {
                return null;
            }

            return new DocumentFieldDateFormatter(new DocumentFieldFormat
            {
                Type = DocumentFieldType.Date,
                Format = tokens.GetTokenValue(TOKEN_FORMAT),
                MissingValue = tokens.GetTokenValue(TOKEN_MISSING_VALUE),
                RegionalSettings = tokens.GetTokenValue(TOKEN_REGIONAL_SETTINGS)
            });
        }

        /// <summary>
        /// Creates a date formatter from a validated date format.
        /// </summary>
        /// <param name="format">Date format definition.</param>
        public DocumentFieldDateFormatter(DocumentFieldFormat format)
        {
            if (format == null)
            {
                throw new ArgumentNullException(nameof(format));
            }

            if (format.Type != DocumentFieldType.Date)
            {
                throw new ArgumentException("The provided format is not a date format.", nameof(format));
            }

            _format = format;
        }

        /// <summary>
        /// Date formatter does not support numeric values.
        /// </summary>
        /// <param name="value">Numeric value.</param>
        /// <param name="outputWidth">Output width.</param>
        /// <returns>Not applicable.</returns>
        public string FormatValue(double value, int? outputWidth = null)
        {
            throw new NotSupportedException("Formatting a double value is not supported for date fields.");
        }

        /// <summary>
        /// Parses a date value with regional settings and formats it.
        /// Falls back to the original value when parsing fails.
        /// </summary>
        /// <param name="value">Input value.</param>
        /// <param name="outputWidth">Output width (ignored).</param>
        /// <returns>Formatted date or original value when parsing fails.</returns>
        public string FormatValue(string value, int? outputWidth = null)
        {
            if (string.IsNullOrWhiteSpace(value))
            {
                // Missing input yields MissingValue when set, otherwise the input unchanged.
                return string.IsNullOrWhiteSpace(_format.MissingValue) ? value : _format.MissingValue;
            }

            var culture = _format.GetCultureFromRegionalSettings();
            if (!DateTime.TryParse(value, culture, System.Globalization.DateTimeStyles.None, out var parsed))
            {
                return value;
            }

            try
            {
                // Pattern letters are case-sensitive, e.g. "MM" is month and "mm" minute; an
                // invalid pattern falls back to the original text.
                return parsed.ToString(GetSelectedFormat(), culture);
            }
            catch (FormatException)
            {
                return value;
            }
        }

        private string GetSelectedFormat()
        {
            // An empty Format defaults to the culture's short date pattern "d".
            return string.IsNullOrWhiteSpace(_format.Format) ? "d" : _format.Format;
        }

        /// <summary>
        /// Serializes date format settings into a format string.
        /// </summary>
        /// <returns>Serialized date format string.</returns>
        public string ToFormatString()
        {
            var tokens = new DocumentFieldFormatTokens();
            tokens.AddToken(TOKEN_TYPE, TOKEN_TYPE_DATE);
            tokens.AddToken(TOKEN_FORMAT, MapStandardDateFormatToToken(_format.Format));
            tokens.AddToken(TOKEN_MISSING_VALUE, _format.MissingValue);
            tokens.AddToken(TOKEN_REGIONAL_SETTINGS, _format.RegionalSettings);

            return tokens.ToString();
        }

        /// <summary>
        /// Converts the formatter settings into a field format descriptor.
        /// </summary>
        /// <returns>Field format descriptor.</returns>
        public DocumentFieldFormat ToDocumentFieldFormat()
        {
            return new DocumentFieldFormat
            {
                Type = _format.Type,
                Format = MapTokenToDateFormat(_format.Format),
                MissingValue = _format.MissingValue,
                RegionalSettings = _format.RegionalSettings
            };
        }

        /// <summary>
        /// Human-readable summary for UI display.
        /// </summary>
        /// <returns>String summary.</returns>
        public override string ToString()
        {
            if (string.IsNullOrWhiteSpace(_format.Format))
            {
                return "Date";
            }

            if (_format.Format.Equals("D"))
            {
                return "Date (regional long)";
            }

            if (_format.Format.Equals("d"))
            {
                return "Date (regional short)";
            }

            return $"Date '{_format.Format}'";
        }

        private static string MapStandardDateFormatToToken(string format)
        {
            if (format == "d")
            {
                return "short";
            }

            if (format == "D")
            {
                return "long";
            }

            return format;
        }

        private static string MapTokenToDateFormat(string token)
        {
            if (token == "short")
            {
                return "d";
            }

            if (token == "long")
            {
                return "D";
            }

            return token;
        }
    }
}
