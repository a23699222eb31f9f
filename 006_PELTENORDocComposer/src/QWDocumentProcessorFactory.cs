/*
 * Chooses a processor from the output file's extension and the document type. The four Word
 * extensions get a QWDocumentWordProcessor, ".pdf" gets a QWDocumentPdfProcessor, and any other
 * extension throws NotSupportedException. A document whose type is not New is opened from its
 * template file, which is resolved against the application file's directory when relative. A New
 * document is built from the QWDocument itself.
 */
using System;
using System.IO;

namespace PELTENOR.DocComposer
{
    public static class QWDocumentProcessorFactory
    {
        public static IQWDocumentProcessor CreateDocumentProcessor(QWDocument document, string outputPath)
        {
            // A path without an extension, such as "report", is treated as ".docx". Matching
            // ignores case, so ".PDF" also selects the PDF processor.
            var ext = Path.GetExtension(outputPath);
            if (string.IsNullOrEmpty(ext))
            {
                ext = ".docx";
            }
            switch (ext.ToLower())
            {
                case ".dotm":
                case ".dotx":
                case ".docm":
                case ".docx":
                    // if template is provided
                    if (document.DocumentType != QWDocumentTypes.New)
                    {
                        return new QWDocumentWordProcessor(GetAbsoluteTemplatePath(document));
                    }
                    return new QWDocumentWordProcessor(document);
                case ".pdf":
                    if (document.DocumentType != QWDocumentTypes.New)
                    {
                        return new QWDocumentPdfProcessor(GetAbsoluteTemplatePath(document));
                    }
                    return new QWDocumentPdfProcessor(document);
                default:
                    throw new NotSupportedException($"Document type {ext} is not supported.");
            }
        }

        /// <summary>
        /// Rooted or empty template paths pass through unchanged. If the application directory does
        /// not exist, the result is an empty string, which the PDF processor constructor rejects
        /// with ArgumentNullException.
        /// </summary>
        private static string GetAbsoluteTemplatePath(QWDocument document)
        {
            // return absolute path if not relative
            var templateFile = document.TemplatePath;
            if (string.IsNullOrEmpty(templateFile) || Path.IsPathRooted(templateFile))
                return templateFile!;

            // get directory of the application file for the document
            var appFile = document.ApplicationFileName;
            var appDir = QWDocumentImageHandler.GetApplicationDirectory(appFile);
            if (!Directory.Exists(appDir!))
                return string.Empty;

            // combine app directory and relative template path
            return Path.Combine(appDir!, templateFile!);
        }
    }
}
