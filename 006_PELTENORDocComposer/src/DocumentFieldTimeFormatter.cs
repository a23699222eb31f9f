using System;

namespace PELTENOR.DocComposer
{
    /// <summary>
    /// Formats document field values using time semantics.
    /// Supports a regional short time format ("t"), regional long time format ("T"),
    /// and custom time format strings.
    /// </summary>
    public sealed class DocumentFieldTimeFormatter : IDocumentFieldFormatter
    {
        private const string TOKEN_TYPE = "T";
        /// <summary>
        /// The type value "T" matches the TOKEN_TYPE name, so "T:T" marks a time field; the
        /// separate TOKEN_FORMAT "F" carries the pattern.
        /// </summary>
        private const string TOKEN_TYPE_TIME = "T";
        private const string TOKEN_FORMAT = "F";
        private const string TOKEN_MISSING_VALUE = "MV";
        private const string TOKEN_REGIONAL_SETTINGS = "RS";

        private readonly DocumentFieldFormat _format;

        /// <summary>
        /// Creates a time formatter from a parsed token collection.
        /// </summary>
        /// <param name="tokens">Parsed format tokens.</param>
        /// <returns>Time formatter or null when tokens are not for time.</returns>
        public static IDocumentFieldFormatter FromDocumentFieldFormatTokens(DocumentFieldFormatTokens tokens)
        {
            if (tokens == null)
            {
                return null;
            }

            // Returning null lets the caller chain the factories with ?? until one accepts the
            // token set.
            if (tokens.GetTokenValue(TOKEN_TYPE) != TOKEN_TYPE_TIME)
            {
                return null;
            }

            return new DocumentFieldTimeFormatter(new DocumentFieldFormat
            {
                Type = DocumentFieldType.Time,
                Format = MapTokenToTimeFormat(tokens.GetTokenValue(TOKEN_FORMAT)),
                MissingValue = tokens.GetTokenValue(TOKEN_MISSING_VALUE),
                RegionalSettings = tokens.GetTokenValue(TOKEN_REGIONAL_SETTINGS)
            });
        }

        /// <summary>
        /// Creates a time formatter from a validated time format.
        /// </summary>
        /// <param name="format">Time format definition.</param>
        public DocumentFieldTimeFormatter(DocumentFieldFormat format)
        {
            if (format == null)
            {
                throw new ArgumentNullException(nameof(format));
            }

            if (format.Type != DocumentFieldType.Time)
            {
                throw new ArgumentException("The provided format is not a time format.", nameof(format));
            }

            _format = format;
        }

        /// <summary>
        /// Creates a time formatter from a field format definition.
        /// </summary>
        /// <param name="format">Field format definition.</param>
        /// <returns>Time formatter or null when the format is not time type.</returns>
        public static DocumentFieldTimeFormatter FromDocumentFieldFormat(DocumentFieldFormat format)
        {
            if (format == null || format.Type != DocumentFieldType.Time)
            {
                return null;
            }

            return new DocumentFieldTimeFormatter(format);
        }

        /// <summary>
        /// Time formatter does not support numeric values.
        /// </summary>
        /// <param name="value">Numeric value.</param>
        /// <param name="outputWidth">Output width.</param>
        /// <returns>Not applicable.</returns>
        public string FormatValue(double value, int? outputWidth = null)
        {
            throw new NotSupportedException("Formatting a double value is not supported for time fields.");
        }

        /// <summary>
        /// Parses a time value with regional settings and formats it.
        /// Returns the original value when parsing fails.
        /// </summary>
        /// <param name="value">Input value.</param>
        /// <param name="outputWidth">Output width (ignored).</param>
        /// <returns>Formatted time or original value when parsing fails.</returns>
        public string FormatValue(string value, int? outputWidth = null)
        {
            if (string.IsNullOrWhiteSpace(value))
            {
                // When no MissingValue is set, the empty or whitespace input is returned as is,
                // including null.
                return string.IsNullOrWhiteSpace(_format.MissingValue) ? value : _format.MissingValue;
            }

            var culture = _format.GetCultureFromRegionalSettings();
            // Parsing uses the same culture as the output, so input must follow the regional
            // settings' date and time order.
            if (!DateTime.TryParse(value, culture, System.Globalization.DateTimeStyles.None, out var parsed))
            {
                return value;
            }

            try
            {
                // A custom pattern that .NET rejects raises FormatException here; the original
                // text is returned instead of failing the document.
                return parsed.ToString(GetSelectedFormat(), culture);
            }
            catch (FormatException)
            {
                return value;
            }
        }

        private string GetSelectedFormat()
        {
            // An empty Format defaults to the culture's short time pattern "t".
            return string.IsNullOrWhiteSpace(_format.Format) ? "t" : _format.Format;
        }

        /// <summary>
        /// Serializes time format settings into a format string.
        /// </summary>
        /// <returns>Serialized time format string.</returns>
        public string ToFormatString()
        {
            var tokens = new DocumentFieldFormatTokens();
            tokens.AddToken(TOKEN_TYPE, TOKEN_TYPE_TIME);
            // "t" and "T" are written as the words "short"/"long", so serialization does not
            // depend on how single letters are read back.
            tokens.AddToken(TOKEN_FORMAT, MapStandardTimeFormatToToken(_format.Format));
            tokens.AddToken(TOKEN_MISSING_VALUE, _format.MissingValue);
            tokens.AddToken(TOKEN_REGIONAL_SETTINGS, _format.RegionalSettings);

            return tokens.ToString();
        }

        private static string MapStandardTimeFormatToToken(string format)
        {
            if (format == "t")
            {
                return "short";
            }

            if (format == "T")
            {
                return "long";
            }

            return format;
        }

        private static string MapTokenToTimeFormat(string token)
        {
            if (token == "short")
            {
                return "t";
            }

            if (token == "long")
            {
                return "T";
            }

            return token;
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
                Format = _format.Format,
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
                return "Time";
            }

            if (_format.Format.Equals("T"))
            {
                return "Time (regional long)";
            }

            if (_format.Format.Equals("t"))
            {
                return "Time (regional short)";
            }

            return $"Time '{_format.Format}'";
        }
    }
}
