/*
 * Parses a style string into optional text and cell formatting for a merge field. A string with no
 * semicolon and no colon is taken whole as a style name. Anything else is read as
 * semicolon-separated key:value pairs, each filling one nullable property, with ParseColor turning
 * color values into System.Drawing colors. Properties the string does not mention stay null.
 */
using System;
using System.Drawing;

namespace PELTENOR.DocComposer
{
    public class MergeFieldStyle
    {
        public Color? TextColor { get; set; }
        public Color? BackgroundColor { get; set; }
        public Color? CellBackgroundColor { get; set; }
        public bool? Bold { get; set; }
        public bool? Italic { get; set; }
        public bool? Underline { get; set; }
        public string? NamedStyle { get; set; }

        /// <summary>
        /// styleString must not be null, since Split is called on it directly. "Heading 1" gives
        /// only NamedStyle "Heading 1", and an empty string gives an empty NamedStyle. "color:Red;
        /// bold:true" gives TextColor Red and Bold true, with NamedStyle left null.
        /// </summary>
        public static MergeFieldStyle FromStylesString(string styleString)
        {
            var style = new MergeFieldStyle();

            var styleParts = styleString.Split(';');
            if (styleParts.Length == 1 && !styleParts[0].Contains(":"))
            {
                style.NamedStyle = styleParts[0].Trim();
                return style;
            }

            foreach (var part in styleParts)
            {
                var keyValue = part.Split(':');
                // A part with no colon or with more than one, such as "color:#FF:00", is skipped.
                // Keys not listed in the switch below are skipped as well.
                if (keyValue.Length == 2)
                {
                    switch (keyValue[0].Trim().ToLower())
                    {
                        case "color":
                            style.TextColor = ParseColor(keyValue[1].Trim());
                            break;
                        case "backcolor":
                            style.BackgroundColor = ParseColor(keyValue[1].Trim());
                            break;
                        case "bold":
                            // Any value other than "true", in any letter case, sets false instead
                            // of leaving the property null.
                            style.Bold = keyValue[1].Trim().Equals("true", StringComparison.OrdinalIgnoreCase);
                            break;
                        case "italic":
                            style.Italic = keyValue[1].Trim().Equals("true", StringComparison.OrdinalIgnoreCase);
                            break;
                        case "underline":
                            style.Underline = keyValue[1].Trim().Equals("true", StringComparison.OrdinalIgnoreCase);
                            break;
                        case "cellbackcolor":
                            style.CellBackgroundColor = ParseColor(keyValue[1].Trim());
                            break;
                    }
                }
            }

            return style;
        }

        /// <summary>
        /// Returns null for blank input and for text that throws while parsing, such as a malformed
        /// hex code after "#". "#FF0000" goes through ColorTranslator.FromHtml and gives red, while
        /// a name such as "Red" goes through Color.FromName.
        /// </summary>
        private static Color? ParseColor(string colorString)
        {
            if (string.IsNullOrWhiteSpace(colorString))
                return null;

            colorString = colorString.Trim();
            try
            {
                // Handle hex colors. May be used to specify opacity.
                if (colorString.StartsWith("#"))
                {
                    return ColorTranslator.FromHtml(colorString);
                }

                // Handle named colors
                Color namedColor = Color.FromName(colorString);
                if (namedColor.IsKnownColor || namedColor.IsNamedColor)
                {
                    return namedColor;
                }

                return null;
            }
            catch
            {
                return null;
            }
        }
    }
}
