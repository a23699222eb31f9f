namespace PELTENOR.UI.WinForms.Extensions;

public static class StringExtensions
{
    /// <summary>
    /// Pads or cuts the value to the field's fixed width for the output file: "a.xls" at width 8
    /// gives "   a.xls", or "a.xls   " with fillLeft false. A null value gives only spaces.
    /// </summary>
    public static string FormatAsFixedWidth(this string? value, int width, bool fillLeft = true)
    {
        value ??= string.Empty;
        if (value.Length > width)
            return value.Substring(0, width);

        return fillLeft ? value.PadLeft(width) : value.PadRight(width);
    }
}
