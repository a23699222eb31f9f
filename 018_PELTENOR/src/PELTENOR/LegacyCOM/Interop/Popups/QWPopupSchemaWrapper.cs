using System;
using System.Collections.Generic;

namespace PELTENOR.LegacyCOM.Interop.Popups
{
    /// <summary>
    /// Defines the QW6 popup schema.
    /// </summary>
    public class QWPopupSchemaWrapper
    {
        private string _fileName;

        internal List<QWPopupFieldSchemaWrapper> _fields = new List<QWPopupFieldSchemaWrapper>();
        internal List<QWPopupLevelSchemaWrapper> _levels = new List<QWPopupLevelSchemaWrapper>();

        /// <summary>
        /// Initializes a new instance of the QWPopupSchemaWrapper class.
        /// </summary>
        /// <param name="fileName">The file name associated with the popup schema. Cannot be null.</param>
        public QWPopupSchemaWrapper(string fileName)
        {
            // Only null is rejected here. The readers themselves reject an empty name.
            _fileName = fileName ?? throw new ArgumentNullException(nameof(fileName), "File name cannot be null.");
        }

        /// <summary>
        /// The Popup ID. Always 1.
        /// </summary>
        public int PopupID { get; internal set; }

        /// <summary>
        /// The title of the popup
        /// </summary>
        public string Title { get; internal set; }

        /// <summary>
        /// The popup file name
        /// </summary>
        public string FileName
        {
            get { return _fileName; }
        }

        /// <summary>
        /// Defines the schema of each field in the popup schema
        /// </summary>
        public IReadOnlyList<QWPopupFieldSchemaWrapper> Fields => _fields;

        /// <summary>
        /// Defines the grouping order of the primary key fields in the popup schema
        /// </summary>
        public IReadOnlyList<QWPopupLevelSchemaWrapper> Levels => _levels;
    }
}
