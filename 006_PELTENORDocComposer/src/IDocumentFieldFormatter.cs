namespace PELTENOR.DocComposer
{
    /// <summary>
    /// Represents a class that correctly converts a given string value to a string compliant
    /// with certain formatting constraints. The given value is expected to be a numerical
    /// value stored as a string.
    /// </summary>
    public interface IDocumentFieldFormatter
    {
        /// <summary>
        /// The optional outputWidth lets a caller ask for a value of a set width.
        /// </summary>
        string FormatValue(string value, int? outputWidth = null);
        string FormatValue(double value, int? outputWidth = null);
        string ToFormatString();
        /// <summary>
        /// Turns the formatter back into its format description.
        /// </summary>
        DocumentFieldFormat ToDocumentFieldFormat();
    }
}
