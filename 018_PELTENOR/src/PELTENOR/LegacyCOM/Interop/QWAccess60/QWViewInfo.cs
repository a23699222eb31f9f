using System;
using System.IO;

namespace PELTENOR.LegacyCOM.Interop.QWAccess60
{
    /// <summary>
    /// Represents a view/context defined by a Supervisor view configuration file (QVM).
    /// </summary>
    /// <example>
    /// Use the view metadata to list the configured views:
    /// <code>
    /// using System;
    /// using QW.LegacyCOM.Interop.QWAccess60;
    ///
    /// void ListViews(string currentModelFilePath)
    /// {
    ///     var viewsPath = currentModelFilePath.ToViewConfigurationFilePath();
    ///     var views = QWViewsConfigurationFileParser.Parse(viewsPath, out var configuredDefault);
    ///
    ///     foreach (var view in views)
    ///     {
    ///         // FilePath is the view template file (e.g., .V5 / .QVM6.V5).
    ///         Console.WriteLine($"{view.Id} - {view.Name} - {view.FilePath}");
    ///     }
    /// }
    /// </code>
    /// </example>
    public sealed class QWViewInfo
    {
        /// <summary>
        /// Initializes a new instance of <see cref="QWViewInfo"/>.
        /// </summary>
        /// <param name="id">View identifier (as defined in the view configuration).</param>
        /// <param name="name">View name.</param>
        /// <param name="filePath">
        /// File path of the corresponding view template (e.g., .V{ViewId} or .QVM6.V{ViewId}).
        /// </param>
        public QWViewInfo(int id, string name, string filePath)
        {
            // No validation: name and filePath may be null when derivation fails.
            Id = id;
            Name = name;
            FilePath = filePath;
        }

        /// <summary>
        /// Gets the path to the view template file (e.g., .V{ViewId} or .QVM6.V{ViewId}).
        /// </summary>
        public string FilePath { get; private set; }

        /// <summary>
        /// Gets the view identifier.
        /// </summary>
        public int Id { get; private set; }

        /// <summary>
        /// Gets the view name.
        /// </summary>
        public string Name { get; private set; }
    }
}
