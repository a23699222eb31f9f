/*
 * Checks a DocumentProperties instance and gathers every problem as an error in one
 * ValidationResult, rather than stopping at the first failed check. The view check opens the
 * application file read-only through a ConnectionWrapper that is disposed at the end of that
 * block. Any exception thrown during the checks becomes one more error, is logged, and skips the
 * checks after it.
 */
using PELTENOR.LegacyCOM.Interop;
using PELTENOR.LegacyCOM.Interop.QWAccess60;
using PELTENOR.Logging;
using System;
using System.IO;

namespace PELTENOR.DocComposer.UI
{
    public class DocumentPropertiesValidator : IValidator<DocumentProperties>
    {
        private static readonly QWLogger _logger = new QWLogger(typeof(DocumentPropertiesValidator));

        public ValidationResult Validate(DocumentProperties doc)
        {
            _logger.LogDebug("[{name}], Validating document properties", nameof(Validate));
            var validationResult = new ValidationResult();

            try
            {
                if (string.IsNullOrWhiteSpace(doc.ApplicationFileName))
                {
                    validationResult.AddError("Application file name is required.");
                }

                // This also runs when the name is blank, because File.Exists returns false for
                // null or empty paths. An empty name therefore gives both the "required" error and
                // the "does not exist" error.
                if (!File.Exists(doc.ApplicationFileName))
                {
                    validationResult.AddError($"Application file does not exist: '{doc.ApplicationFileName}'");
                }

                if (!string.IsNullOrEmpty(doc.ViewName))
                {
                    using ConnectionWrapper connectionWrapper = new ConnectionWrapper();
                    // This runs whenever a view name is given, even if the file was just reported
                    // missing. If the open throws, the catch below handles it and the name and
                    // template checks are skipped.
                    connectionWrapper.OpenFileReadOnly(doc.ApplicationFileName);
                    if (!connectionWrapper.ViewExists(doc.ViewName))
                    {
                        validationResult.AddError($"View does not exist: '{doc.ViewName}'");
                    }

                }

                if (string.IsNullOrEmpty(doc.DocumentName))
                {
                    validationResult.AddError("Document name is required.");
                }

                // Only Word documents need a template path. Other document types pass with it
                // empty.
                if (doc.DocumentType == QWDocumentTypes.Word && string.IsNullOrEmpty(doc.TemplateDocumentPath))
                {
                    validationResult.AddError("Template document path is required for Word templates.");
                }
            }
            catch (Exception ex)
            {
                // This also covers a null doc. The first property access throws, and its message
                // comes back as an error instead of propagating.
                validationResult.AddError($"Error validating document properties: {ex.Message}");
                _logger.LogError(ex, "[{name}], Error validating document properties", nameof(Validate));
            }
            return validationResult;
        }
    }
}
