using System;
using System.Globalization;
using System.Text;

namespace PELTENOR.Shared
{
    public static class ParseExtensions
    {
        private const NumberStyles NumericStyles = NumberStyles.Float | NumberStyles.AllowThousands;

        /// <summary>
        /// Parses with the current culture's separators, e.g. "5,123.4500" in en-US.
        /// </summary>
        public static bool TryParseDouble(this string value, out double result)
            => TryParseDouble(value, CultureInfo.CurrentCulture, out result);

        public static bool TryParseDouble(this string value, IFormatProvider provider, out double result)
            => double.TryParse(value, NumericStyles, provider ?? CultureInfo.CurrentCulture, out result);

        /// <summary>
        /// A string is parsed with the provider; any other value is converted with it. False (and 0)
        /// when the value is null or does not convert.
        /// </summary>
        public static bool TryConvertToDouble(object value, IFormatProvider provider, out double result)
        {
            result = 0;
            if (value is string text)
                return TryParseDouble(text, provider, out result);

            try
            {
                if (value == null || value == DBNull.Value)
                    return false;

                result = Convert.ToDouble(value, provider ?? CultureInfo.CurrentCulture);
                return true;
            }
            catch (Exception ex) when (ex is FormatException || ex is InvalidCastException || ex is OverflowException)
            {
                return false;
            }
        }

        /// <summary>
        /// Rewrites a number written with either separator convention for the invariant culture:
        /// the last '.' or ',' is the decimal point unless that sign occurs more than once (then it
        /// groups thousands); other separators and spaces are dropped. "6,0" gives "6.0",
        /// "1.234,5" gives "1234.5", "1,234,567" gives "1234567".
        /// </summary>
        public static string SanitizeNumericStringToInvariantCulture(string value)
        {
            if (string.IsNullOrWhiteSpace(value))
                return value;

            var text = value.Trim();
            var decimalIndex = Math.Max(text.LastIndexOf('.'), text.LastIndexOf(','));
            if (decimalIndex >= 0 && text.IndexOf(text[decimalIndex]) != decimalIndex)
                decimalIndex = -1;

            var builder = new StringBuilder(text.Length);
            for (var i = 0; i < text.Length; i++)
            {
                var c = text[i];
                if (c == '.' || c == ',')
                {
                    if (i == decimalIndex)
                        builder.Append('.');
                }
                else if (!char.IsWhiteSpace(c))
                {
                    builder.Append(c);
                }
            }

            return builder.ToString();
        }
    }
}
