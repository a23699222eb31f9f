using System.Collections.Generic;

namespace PELTENOR.LegacyCOM.Interop.Popups
{
    /// <summary>
    /// A PELTENOR 6 popup record wrapper, containing the key and values fields
    /// </summary>
    public class QWPopupDataRecordWrapper
    {
        /// <summary>
        /// Internal and mutable so the data reader can fill it, while callers only see it as
        /// read-only through Values.
        /// </summary>
        internal List<string> _values = new List<string>();

        /// <summary>
        /// The primary key concatenation of the fields up, to, and including the sorted-on field
        /// </summary>
        public string Key { get; internal set; }

        /// <summary>
        /// The parent record key. Empty for root records.
        /// </summary>
        public string ParentKey { get; internal set; }

        /// <summary>
        /// The nth-level of popup associated with the record
        /// </summary>
        public int Level { get; internal set; }

        /// <summary>
        /// All fields associated with the popup record
        /// </summary>
        public IReadOnlyList<string> Values => _values;
    }
}
