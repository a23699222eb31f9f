namespace PELTENOR.LegacyCOM.Interop.Popups
{
    /// <summary>
    /// Defines the level metadata of the PELTENOR 6 popup schema
    /// </summary>
    public class QWPopupLevelSchemaWrapper
    {
        /// <summary>
        /// The nth-level of popup
        /// </summary>
        public int Level { get; set; }

        /// <summary>
        /// The primary key value of this level
        /// </summary>
        public string Value { get; set; }
    }
}
