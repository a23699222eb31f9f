using System;

namespace PELTENOR.DocComposer
{
    /// <summary>
    /// Formats document field values using text semantics.
    /// Supports text transform options: OriginalText, Uppercase, Lowercase and MissingValue fallback.
    /// </summary>
    public sealed class DocumentFieldTextFormatter : IDocumentFieldFormatter
    {
        private const string TOKEN_TYPE = "T";
        /// <summary>
        /// "TX" distinguishes text from time, which uses "T" as its type value.
        /// </summary>
        private const string TOKEN_TYPE_TEXT = "TX";
        private const string TOKEN_FORMAT_TYPE = "FT";
        private const string TOKEN_MISSING_VALUE = "MV";

        private const string TOKEN_FORMAT_TYPE_ORIGINALTEXT = "O";
        private const string TOKEN_FORMAT_TYPE_UPPERCASE = "U";
        private const string TOKEN_FORMAT_TYPE_LOWERCASE = "L";

        private readonly DocumentFieldFormat _format;

        /// <summary>
        /// Creates a text formatter from a parsed token collection.
        /// </summary>
        /// <param name="tokens">Parsed format tokens.</param>
        /// <returns>Text formatter or null when tokens are not for text.</returns>
        public static IDocumentFieldFormatter FromDocumentFieldFormatTokens(DocumentFieldFormatTokens tokens)
        {
            if (tokens == null)
            {
                return null;
            }

            // Text is tried last in the factory chain; a token set with an unknown type is
            // rejected by all four.
            if (tokens.GetTokenValue(TOKEN_TYPE) != TOKEN_TYPE_TEXT)
            {
                return null;
            }

            return new DocumentFieldTextFormatter(new DocumentFieldFormat
            {
                Type = DocumentFieldType.Text,
                FormatType = ParseFormatType(tokens.GetTokenValue(TOKEN_FORMAT_TYPE)),
                MissingValue = tokens.GetTokenValue(TOKEN_MISSING_VALUE)
            });
        }

        /// <summary>
        /// Creates a text formatter from a validated text format.
        /// </summary>
        /// <param name="format">Text format definition.</param>
        public DocumentFieldTextFormatter(DocumentFieldFormat format)
        {
            if (format == null)
            {
                throw new ArgumentNullException(nameof(format));
            }

            if (format.Type != DocumentFieldType.Text)
            {
                throw new ArgumentException("The provided format is not a text format.", nameof(format));
            }

            _format = format;
        }

        /// <summary>
        /// Text formatter does not support numeric values.
        /// </summary>
        /// <param name="value">Numeric value.</param>
        /// <param name="outputWidth">Output width.</param>
        /// <returns>Not applicable.</returns>
        public string FormatValue(double value, int? outputWidth = null)
        {
            throw new NotSupportedException("Formatting a double value is not supported for text fields.");
        }

        /// <summary>
        /// Formats text according to selected text mode:
        /// OriginalText (returns value), Uppercase, Lowercase, MissingValue fallback when value is empty.
        /// </summary>
        /// <param name="value">Input value.</param>
        /// <param name="outputWidth">Output width (ignored).</param>
        /// <returns>Formatted text.</returns>
        public string FormatValue(string value, int? outputWidth = null)
        {
            if (string.IsNullOrWhiteSpace(value))
            {
                // The whitespace check runs before any case mapping, so MissingValue is never
                // upper- or lower-cased.
                return string.IsNullOrWhiteSpace(_format.MissingValue) ? value : _format.MissingValue;
            }

            switch (_format.FormatType)
            {
                case DocumentFieldFormatType.OriginalText:
                    return value;
                case DocumentFieldFormatType.Uppercase:
                    // Invariant casing keeps output independent of the current culture; this
                    // formatter has no regional setting.
                    return value?.ToUpperInvariant();
                case DocumentFieldFormatType.Lowercase:
                    return value?.ToLowerInvariant();
            }

            return value;
        }

        /// <summary>
        /// Serializes text format settings into a format string.
        /// </summary>
        /// <returns>Serialized text format string.</returns>
        public string ToFormatString()
        {
            var tokens = new DocumentFieldFormatTokens();
            tokens.AddToken(TOKEN_TYPE, TOKEN_TYPE_TEXT);
            tokens.AddToken(TOKEN_FORMAT_TYPE, GetFormatType(_format.FormatType));
            tokens.AddToken(TOKEN_MISSING_VALUE, _format.MissingValue);

            return tokens.ToString();
        }

        private static DocumentFieldFormatType? ParseFormatType(string value)
        {
            if (string.IsNullOrWhiteSpace(value))
            {
                return null;
            }

            // Parsing is case-insensitive, so "u" and "U" both mean uppercase.
            switch (value.Trim().ToUpperInvariant())
            {
                case TOKEN_FORMAT_TYPE_ORIGINALTEXT:
                    return DocumentFieldFormatType.OriginalText;
                case TOKEN_FORMAT_TYPE_LOWERCASE:
                    return DocumentFieldFormatType.Lowercase;
                case TOKEN_FORMAT_TYPE_UPPERCASE:
                    return DocumentFieldFormatType.Uppercase;
                default:
                    return null;
            }
        }

        private static string GetFormatType(DocumentFieldFormatType? formatType)
        {
            if (!formatType.HasValue)
            {
                // A null FormatType writes no FT token, because AddToken skips null values.
                return null;
            }

            switch (formatType)
            {
                case DocumentFieldFormatType.Uppercase:
                    return TOKEN_FORMAT_TYPE_UPPERCASE;
                case DocumentFieldFormatType.Lowercase:
                    return TOKEN_FORMAT_TYPE_LOWERCASE;
                case DocumentFieldFormatType.OriginalText:
                    return TOKEN_FORMAT_TYPE_ORIGINALTEXT;
                default:
                    return null;
            }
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
                FormatType = _format.FormatType,
                MissingValue = _format.MissingValue
            };
        }

        /// <summary>
        /// Human-readable summary for UI display.
        /// </summary>
        /// <returns>String summary.</returns>
        public override string ToString()
        {
            switch (_format.FormatType)
            {
                case DocumentFieldFormatType.OriginalText:
                    return "Text";
                case DocumentFieldFormatType.Uppercase:
                    return "Uppercase";
                case DocumentFieldFormatType.Lowercase:
                    return "Lowercase";
            }

            return "Text";
        }
    }
}
