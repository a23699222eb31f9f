namespace PELTENOR.LegacyCOM.Interop.Popups
{
    /// <summary>
    /// Defines the PELTENOR 6 popup field schema
    /// </summary>
    public class QWPopupFieldSchemaWrapper
    {
        /// <summary>
        /// The ordinal-position of the field in the popup
        /// </summary>
        public int Position { get; set; }

        /// <summary>
        /// The field's character-length
        /// </summary>
        /// <remarks>
        /// Field lengths can be represented this way in popup schema:
        ///   Field lengths 10 or under are represented in raw length
        ///   Field lengths between 11 to 15 are represented by: 10 + .X
        ///   Field lengths over 15 are represented by: (HEX:5800 + length)
        /// </remarks>
        public int Length { get; set; }

        /// <summary>
        /// The characters used to represent the field in the LayeredDisplay
        /// </summary>
        public string DisplayName { get; set; }
    }
}
