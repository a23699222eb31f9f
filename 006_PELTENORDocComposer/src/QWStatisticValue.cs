namespace PELTENOR.DocComposer
{
    /// <summary>
    /// Represents the result of evaluating a statistic amount.
    /// </summary>
    public sealed class QWStatisticValue
    {
        /// <summary>
        /// Gets or sets the value as a double for continued calculations.
        /// </summary>
        public double? NumericValue { get; set; }

        /// <summary>
        /// Gets or sets the value as a string, usually for output generation.
        /// </summary>
        public string? FormattedValue { get; set; } = string.Empty;
    }
}
