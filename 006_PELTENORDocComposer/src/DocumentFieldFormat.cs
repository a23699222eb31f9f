using System;
using System.Globalization;

namespace PELTENOR.DocComposer
{
    /// <summary>
    /// Formats document field values according to field type and configured rules.
    /// Delegates formatting to type-specific formatters.
    /// </summary>
    public sealed class DocumentFieldFormat
    {
        /// <summary>
        /// Data type of the formatted field.
        /// </summary>
        public DocumentFieldType Type { get; set; }
        /// <summary>
        /// Optional style for numeric or text output.
        /// </summary>
        public DocumentFieldFormatType? FormatType { get; set; }
        /// <summary>
        /// Date/time output style (e.g. short/long) or custom pattern.
        /// </summary>
        public string Format { get; set; }
        /// <summary>
        /// Number of decimal places for numeric output.
        /// </summary>
        public int Decimals { get; set; }
        /// <summary>
        /// Adds/removes digit grouping separators.
        /// </summary>
        public bool? ThousandSeparator { get; set; }
        /// <summary>
        /// Pads numbers with zeros up to OutputWidth.
        /// </summary>
        public bool? LeadingZeros { get; set; }
        /// <summary>
        /// Culture name used for date/time/number formatting. When absent, the current culture is used.
        /// </summary>
        public string RegionalSettings { get; set; }
        /// <summary>
        /// Fallback value when the input value is empty.
        /// </summary>
        public string MissingValue { get; set; }

        /// <summary>
        /// Creates a type-specific formatter from serialized tokens.
        /// Returns the first parser that accepts the provided token set.
        /// </summary>
        /// <param name="tokens">Parsed formatter settings.</param>
        /// <returns>Type-specific formatter instance.</returns>
        private static IDocumentFieldFormatter CreateDocumentFieldFormatter(DocumentFieldFormatTokens tokens)
        {
            if (tokens == null)
            {
                throw new ArgumentNullException(nameof(tokens), "Format tokens cannot be null.");
            }

            // Order matters only if the type checks overlapped; as written each factory accepts
            // one distinct "T" value.
            var formatter =
                DocumentFieldNumericFormatter.FromDocumentFieldFormatTokens(tokens) ??
                DocumentFieldDateFormatter.FromDocumentFieldFormatTokens(tokens) ??
                DocumentFieldTimeFormatter.FromDocumentFieldFormatTokens(tokens) ??
                DocumentFieldTextFormatter.FromDocumentFieldFormatTokens(tokens);

            if (formatter != null)
            {
                return formatter;
            }

            // Reached when the type token is missing or unknown.
            throw new ArgumentOutOfRangeException(nameof(tokens), "The provided format tokens do not correspond to a known field format.");
        }

        /// <summary>
        /// Builds the formatter instance for the configured Type.
        /// Throws when the type is unknown.
        /// </summary>
        /// <returns>Type-specific document field formatter.</returns>
        private IDocumentFieldFormatter CreateDocumentFieldFormatter()
        {
            // A new formatter is built on each call and wraps this instance, so changes to
            // properties take effect at once.
            switch (Type)
            {
                case DocumentFieldType.Numeric:
                    return new DocumentFieldNumericFormatter(this);
                case DocumentFieldType.Date:
                    return new DocumentFieldDateFormatter(this);
                case DocumentFieldType.Time:
                    return new DocumentFieldTimeFormatter(this);
                case DocumentFieldType.Text:
                    return new DocumentFieldTextFormatter(this);
                default:
                    throw new ArgumentOutOfRangeException(nameof(Type), Type, "Unknown field format type.");
            }
        }

        /// <summary>
        /// Creates a formatting descriptor from a serialized format string.
        /// </summary>
        /// <param name="formatString">Serialized format string.</param>
        /// <returns>Configured field format descriptor.</returns>
        public static DocumentFieldFormat FromFormatString(string formatString)
        {
            if (string.IsNullOrWhiteSpace(formatString))
            {
                throw new ArgumentException("Format string cannot be null or whitespace.", nameof(formatString));
            }

            var tokens = DocumentFieldFormatTokens.FromFormatString(formatString);
            var formatter = CreateDocumentFieldFormatter(tokens);

            // Parsing goes through a formatter so that the same token rules apply in both
            // directions; the returned descriptor is a new object.
            return formatter.ToDocumentFieldFormat();
        }

        /// <summary>
        /// Resolves the culture used for localized formatting.
        /// Uses RegionalSettings when provided, otherwise the current thread culture.
        /// </summary>
        /// <returns>The effective culture.</returns>
        public CultureInfo GetCultureFromRegionalSettings()
        {
            var cultureName = RegionalSettings;
            if (string.IsNullOrWhiteSpace(cultureName))
            {
                cultureName = CultureInfo.CurrentCulture.Name;
            }

            if (!string.IsNullOrWhiteSpace(cultureName))
            {
                // GetCultureInfo throws CultureNotFoundException for an unknown culture name in
                // RegionalSettings.
                return CultureInfo.GetCultureInfo(cultureName);
            }

            // Reached when the current culture is invariant, whose name is empty.
            return CultureInfo.CurrentCulture;
        }

        /// <summary>
        /// Serializes the current descriptor for persistence or client transport.
        /// </summary>
        /// <returns>Serialized format string.</returns>
        public string ToFormatString()
        {
            return CreateDocumentFieldFormatter().ToFormatString();
        }

        /// <summary>
        /// Human-readable summary of the format for UI.
        /// </summary>
        /// <returns>Display string.</returns>
        public override string ToString()
        {
            return CreateDocumentFieldFormatter().ToString();
        }

        /// <summary>
        /// Formats a string value using the configured field format.
        /// Empty values return MissingValue.
        /// </summary>
        /// <param name="value">Input value.</param>
        /// <param name="outputWidth">Optional minimum width for leading zero padding.</param>
        /// <returns>Formatted output value.</returns>
        public string FormatValue(string value, int? outputWidth = null)
        {
            return CreateDocumentFieldFormatter().FormatValue(value, outputWidth);
        }

        /// <summary>
        /// Formats a numeric value using the configured field format.
        /// </summary>
        /// <param name="value">Input value.</param>
        /// <param name="outputWidth">Optional minimum width for leading zero padding.</param>
        /// <returns>Formatted output value.</returns>
        public string FormatValue(double value, int? outputWidth = null)
        {
            return CreateDocumentFieldFormatter().FormatValue(value, outputWidth);
        }
    }
}
