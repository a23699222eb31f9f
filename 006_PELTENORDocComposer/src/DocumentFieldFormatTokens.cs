using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;

namespace PELTENOR.DocComposer
{
    /// <summary>
    /// Utility for parsing and composing document field format tokens.
    /// Tokens are separated by semicolons and are expected to be in the form Name:Value.
    /// Semicolons in values can be escaped by doubling them (e.g. ;; means a literal ;).
    /// Examples:
    ///  - "T:N;DP:2;TS:1" meaning Type = numeric, Decimals = 2, ThousandSeparator = true
    ///  - "T:D;F:yyyy-MM-dd" meaning Type = date, Format = yyyy-MM-dd
    /// </summary>
    public sealed class DocumentFieldFormatTokens
    {
        public const string TOKEN_SEPARATOR = ";";
        public const char TOKEN_SEPARATOR_CHAR = ';';
        public const string TOKEN_VALUE_SEPARATOR = ":";

        /// <summary>
        /// Later tokens with the same name overwrite earlier ones, so a parsed string keeps only
        /// the last value for each name. Output order in ToString follows dictionary enumeration.
        /// </summary>
        private readonly Dictionary<string, string> _tokens = new Dictionary<string, string>();

        /// <summary>
        /// Adds or replaces a token with a string value.
        /// </summary>
        /// <param name="name">Token name</param>
        /// <param name="value">Token value</param>
        public void AddToken(string name, string value)
        {
            // Empty or whitespace values are dropped rather than stored, so passing null clears
            // nothing and GetTokenValue returns null for them. Callers rely on this to omit unset
            // settings.
            if (!string.IsNullOrWhiteSpace(value))
            {
                _tokens[name] = value;
            }
        }

        /// <summary>
        /// Adds or replaces a boolean token (stored as 1 or 0).
        /// </summary>
        /// <param name="name">Token name</param>
        /// <param name="value">Token value</param>
        public void AddBooleanToken(string name, bool? value)
        {
            if (value.HasValue)
            {
                _tokens[name] = value.Value ? "1" : "0";
            }
        }

        /// <summary>
        /// Gets a token value by name, or null when missing.
        /// </summary>
        /// <param name="name">Token name</param>
        /// <returns>The raw token value, or null.</returns>
        public string GetTokenValue(string name)
        {
            return _tokens.TryGetValue(name, out var value) ? value : null;
        }

        /// <summary>
        /// Gets a boolean token value by name, or null when missing or invalid.
        /// </summary>
        /// <param name="name">Token name</param>
        /// <returns>True/False when valid, otherwise null.</returns>
        public bool? GetBoolTokenValue(string name)
        {
            var stringValue = GetTokenValue(name);
            if (stringValue == "1")
            {
                return true;
            }

            if (stringValue == "0")
            {
                return false;
            }

            return null;
        }

        /// <summary>
        /// Formats all tokens in name:value form with escapes applied.
        /// </summary>
        /// <returns>The serialized token string.</returns>
        public override string ToString()
        {
            // Only values are escaped; names containing ';' or ':' would not survive a round trip
            // through FromFormatString.
            return string.Join(TOKEN_SEPARATOR, _tokens.Select(t => string.Concat(t.Key, TOKEN_VALUE_SEPARATOR, EscapeValue(t.Value))));
        }

        /// <summary>
        /// Parses a formatString into tokens, respecting escaped semicolons in values.
        /// </summary>
        /// <param name="formatString">Serialized format string.</param>
        /// <returns>Parsed token collection.</returns>
        public static DocumentFieldFormatTokens FromFormatString(string formatString)
        {
            var result = new DocumentFieldFormatTokens();
            if (string.IsNullOrWhiteSpace(formatString))
            {
                return result;
            }

            foreach (var t in SplitTokens(formatString))
            {
                // The first colon splits name from value, so values may contain further colons
                // (e.g. "F:HH:mm" gives F = "HH:mm").
                var colonIndex = t.IndexOf(TOKEN_VALUE_SEPARATOR);
                // Segments with no colon, or starting with one (empty name), are skipped silently.
                if (colonIndex > 0)
                {
                    var name = t.Substring(0, colonIndex).Trim();
                    // The value is not trimmed, unlike the name; whitespace inside values such as
                    // date patterns is kept.
                    var value = t.Substring(colonIndex + 1);
                    result.AddToken(name, value);
                }
            }

            return result;
        }

        private static string EscapeValue(string value)
        {
            // Escape semicolons by doubling them
            return value.Replace(TOKEN_SEPARATOR, TOKEN_SEPARATOR + TOKEN_SEPARATOR);
        }

        private static IEnumerable<string> SplitTokens(string formatString)
        {
            // Split the token string while honoring escaped semicolons (;;)
            var token = new StringBuilder();
            for (var i = 0; i < formatString.Length; i++)
            {
                var ch = formatString[i];
                if (ch == TOKEN_SEPARATOR_CHAR)
                {
                    // A doubled separator inside a value becomes one literal ';'. For
                    // "F:a;;b;DP:2" the tokens are "F:a;b" and "DP:2".
                    if (i + 1 < formatString.Length && formatString[i + 1] == TOKEN_SEPARATOR_CHAR)
                    {
                        // escaped semicolon
                        token.Append(TOKEN_SEPARATOR_CHAR);
                        i++;
                        continue;
                    }

                    yield return token.ToString();
                    token.Clear();
                }
                else
                {
                    token.Append(ch);
                }
            }

            // The trailing segment is always yielded, even when empty after a final separator; it
            // then has no colon and is skipped by the caller.
            yield return token.ToString();
        }
    }
}
