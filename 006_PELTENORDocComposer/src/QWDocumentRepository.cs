/*
 * Stores and retrieves document definitions in an application database through Entity Framework
 * Core, converting between the editor-side QWDocument model and the persisted Document entity.
 * QWDocumentDbMapper holds the two-way conversions: enum mappings with a fallback value, JSON
 * serialization of the default font and of the element tree, and an in-place merge used when an
 * existing row is republished. QWDocumentRepository opens a fresh database context inside each
 * public call and wraps every call in an ExecutionTimer. It looks documents up by name, so the
 * name serves as the key for finding, renaming, duplicating, publishing and unpublishing. Run
 * events are handed to a domain event dispatcher rather than saved through the context that method
 * opens.
 */
using Microsoft.EntityFrameworkCore;
using PELTENOR.Core.Configuration.Options;
using PELTENOR.Core.Data;
using PELTENOR.Core.Features.Documents.Events;
using PELTENOR.Core.Infrastructure.Domain;
using PELTENOR.Data;
using PELTENOR.Data.ApplicationModels;
using PELTENOR.Data.AuditLogModels;
using PELTENOR.Logging;
using PELTENOR.Shared;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading;

namespace PELTENOR.DocComposer
{
    /// <summary>
    /// Extension methods converting between editor and database models. Each enum mapping sends any
    /// value it does not list to its default arm (Portrait, Word or QWDocument), so a member added
    /// to one enum maps to that default until a case is added here.
    /// </summary>
    static class QWDocumentDbMapper
    {
        public static DocumentOrientations ToDocumentOrientations(this QWDocumentOrientation orientation)
        {
            return orientation switch
            {
                QWDocumentOrientation.Portrait => DocumentOrientations.Portrait,
                QWDocumentOrientation.Landscape => DocumentOrientations.Landscape,
                _ => DocumentOrientations.Portrait
            };
        }

        public static DocumentOutputTypes ToDocumentOutputTypes(this QWDocumentOutputTypes outputType)
        {
            return outputType switch
            {
                QWDocumentOutputTypes.Word => DocumentOutputTypes.Word,
                QWDocumentOutputTypes.Pdf => DocumentOutputTypes.Pdf,
                _ => DocumentOutputTypes.Word
            };
        }

        public static DocumentTypes ToDocumentTypes(this QWDocumentTypes documentType)
        {
            return documentType switch
            {
                QWDocumentTypes.QWDocument => DocumentTypes.QWDocument,
                QWDocumentTypes.WordTemplate => DocumentTypes.WordTemplate,
                _ => DocumentTypes.QWDocument,
            };
        }

        public static QWDocumentOrientation ToQWDocumentOrientations(this DocumentOrientations outputType)
        {
            return outputType switch
            {
                DocumentOrientations.Portrait => QWDocumentOrientation.Portrait,
                DocumentOrientations.Landscape => QWDocumentOrientation.Landscape,
                _ => QWDocumentOrientation.Portrait
            };
        }

        public static QWDocumentOutputTypes ToQWDocumentOutputTypes(this DocumentOutputTypes outputType)
        {
            return outputType switch
            {
                DocumentOutputTypes.Word => QWDocumentOutputTypes.Word,
                DocumentOutputTypes.Pdf => QWDocumentOutputTypes.Pdf,
                _ => QWDocumentOutputTypes.Word
            };
        }

        public static QWDocumentTypes ToQWDocumentTypes(this DocumentTypes documentType)
        {
            return documentType switch
            {
                DocumentTypes.QWDocument => QWDocumentTypes.QWDocument,
                DocumentTypes.WordTemplate => QWDocumentTypes.WordTemplate,
                _ => QWDocumentTypes.QWDocument,
            };
        }

        /// <summary>
        /// Copies the editable fields from a freshly mapped source onto an entity loaded by the
        /// context. Name and the key are not copied, so the target keeps its identity and is saved
        /// as an update rather than an insert. Returns the target so the call can be chained.
        /// </summary>
        public static Document UpdateFromDocument(this Document targetDocument, Document sourceDocument)
        {

            targetDocument.Description = sourceDocument.Description;
            targetDocument.ViewName = sourceDocument.ViewName;
            targetDocument.DefaultOutputPath = sourceDocument.DefaultOutputPath;
            targetDocument.DefaultOutputType = sourceDocument.DefaultOutputType;
            targetDocument.MacrosEnabled = sourceDocument.MacrosEnabled;
            targetDocument.Orientation = sourceDocument.Orientation;
            targetDocument.DefaultFontJson = sourceDocument.DefaultFontJson;
            targetDocument.DocumentType = sourceDocument.DocumentType;
            // Only the detail matching the new DocumentType is kept. A QWDocument keeps definition
            // detail and loses template detail; any other type keeps template detail and loses
            // definition detail. For example, switching a WordTemplate to a QWDocument sets
            // DocumentTemplateDetail to null below.
            if (sourceDocument.DocumentType == DocumentTypes.QWDocument)
            {
                if (sourceDocument.DocumentDefinitionDetail != null)
                {
                    // When the target already has a detail row, only its JSON is copied. The row
                    // the context already tracks is then modified in place instead of being
                    // swapped for the source's new object.
                    if (targetDocument.DocumentDefinitionDetail != null)
                    {
                        targetDocument.DocumentDefinitionDetail.DocumentJson = sourceDocument.DocumentDefinitionDetail.DocumentJson;
                    }
                    else
                    {
                        // The target has no detail yet, so the source's detail object is attached
                        // as it is and becomes a new row on save.
                        targetDocument.DocumentDefinitionDetail = sourceDocument.DocumentDefinitionDetail;
                    }
                }
                else
                {
                    // The source has no definition, so any definition on the target is dropped
                    // too.
                    targetDocument.DocumentDefinitionDetail = null;
                }
                targetDocument.DocumentTemplateDetail = null;
            }
            else
            {
                // Reached for WordTemplate and for any DocumentTypes value other than QWDocument.
                if (sourceDocument.DocumentTemplateDetail != null)
                {
                    if (targetDocument.DocumentTemplateDetail != null)
                    {
                        targetDocument.DocumentTemplateDetail.TemplatePath = sourceDocument.DocumentTemplateDetail.TemplatePath;
                    }
                    else
                    {
                        targetDocument.DocumentTemplateDetail = sourceDocument.DocumentTemplateDetail;
                    }
                }
                else
                {
                    targetDocument.DocumentTemplateDetail = null;
                }
                targetDocument.DocumentDefinitionDetail = null;
            }

            return targetDocument;
        }
        /// <summary>
        /// Builds a new entity that no context tracks yet. Description is always empty here, and
        /// UpdateFromDocument copies that empty value onto an existing row when it is republished.
        /// </summary>
        public static Document ToDocument(this QWDocument document)
        {
            // A null DefaultFont serializes to the text "null", which ToQWDocument treats as
            // non-empty and deserializes back to a null font.
            Document newDocument = new Document()
            {
                Name = document.Name,
                Description = "",
                ViewName = document.ApplicationView,
                DocumentType = ToDocumentTypes(document.DocumentType),
                DefaultOutputPath = document.DefaultOutputPath,
                DefaultOutputType = ToDocumentOutputTypes(document.DefaultOutputType),
                MacrosEnabled = document.MacrosEnabled,
                Orientation = ToDocumentOrientations(document.Orientation),
                DefaultFontJson = Newtonsoft.Json.JsonConvert.SerializeObject(document.DefaultFont),

            };

            // Only the detail for the document's own type is created; a type not listed here gets
            // neither detail.
            switch (document.DocumentType)
            {
                case QWDocumentTypes.QWDocument:
                    newDocument.DocumentDefinitionDetail = document.ToDocumentDefinitionDetail();
                    break;
                case QWDocumentTypes.WordTemplate:
                    newDocument.DocumentTemplateDetail = document.ToDocumentTemplateDetail();
                    break;
            }

            return newDocument;
        }
        /// <summary>
        /// TypeNameHandling.Objects writes a $type entry naming the concrete .NET type of each
        /// object. This lets ToQWDocumentElements rebuild polymorphic elements, and it reads the
        /// JSON with the same setting.
        /// </summary>
        public static DocumentDefinitionDetail ToDocumentDefinitionDetail(this QWDocument document)
        {
            Newtonsoft.Json.JsonSerializerSettings serializationSettings = new()
            {
                TypeNameHandling = Newtonsoft.Json.TypeNameHandling.Objects,
            };
            return new DocumentDefinitionDetail()
            {
                DocumentJson = Newtonsoft.Json.JsonConvert.SerializeObject(document.DocumentElements, serializationSettings),
            };
        }
        public static DocumentTemplateDetail ToDocumentTemplateDetail(this QWDocument document)
        {
            return new DocumentTemplateDetail
            {
                TemplatePath = document.TemplatePath,
            };
        }

        public static QWDocumentElements ToQWDocumentElements(this DocumentDefinitionDetail details)
        {
            Newtonsoft.Json.JsonSerializerSettings serializationSettings = new()
            {
                TypeNameHandling = Newtonsoft.Json.TypeNameHandling.Objects,
                SerializationBinder = new DocumentElementsBinder(),
            };
            return Newtonsoft.Json.JsonConvert.DeserializeObject<QWDocumentElements>(details.DocumentJson, serializationSettings);

        }

        /// <summary>
        /// The base binder resolves the named type first. Any type whose namespace is null or does
        /// not start with "PELTENOR." is then rejected with a JsonSerializationException, which
        /// aborts the whole deserialization. The check is an ordinal, case-sensitive prefix test,
        /// so a $type naming System.IO.FileInfo throws.
        /// </summary>
        private sealed class DocumentElementsBinder : Newtonsoft.Json.Serialization.DefaultSerializationBinder
        {
            public override Type BindToType(string assemblyName, string typeName)
            {
                var type = base.BindToType(assemblyName, typeName);
                if (type.Namespace == null || !type.Namespace.StartsWith("PELTENOR.", StringComparison.Ordinal))
                    throw new Newtonsoft.Json.JsonSerializationException("Type '" + typeName + "' is not allowed in document definitions.");
                return type;
            }
        }

        /// <summary>
        /// Builds the editor model from an entity and sets IsNew to false. An empty or null
        /// DefaultFontJson gives a null font. The detail navigations are read through ?., so a
        /// detail that the caller did not load comes back as null elements or a null template path.
        /// </summary>
        public static QWDocument ToQWDocument(this Document document)
        {
            QWDocument newQWDocument = new QWDocument()
            {
                DocumentType = document.DocumentType.ToQWDocumentTypes(),
                ApplicationView = document.ViewName,
                Name = document.Name,
                DefaultOutputPath = document.DefaultOutputPath,
                DefaultOutputType = document.DefaultOutputType.ToQWDocumentOutputTypes(),
                MacrosEnabled = document.MacrosEnabled,
                IsNew = false,
                Orientation = document.Orientation.ToQWDocumentOrientations(),
                DefaultFont = !string.IsNullOrEmpty(document.DefaultFontJson) ? Newtonsoft.Json.JsonConvert.DeserializeObject<QWFont>(document.DefaultFontJson) : null,

            };
            // Only the part matching the stored type is filled; the other stays at its QWDocument
            // default.
            switch (document.DocumentType)
            {
                case PELTENOR.Data.ApplicationModels.DocumentTypes.QWDocument:
                    newQWDocument.DocumentElements = document.DocumentDefinitionDetail?.ToQWDocumentElements();
                    break;
                case PELTENOR.Data.ApplicationModels.DocumentTypes.WordTemplate:
                    newQWDocument.TemplatePath = document.DocumentTemplateDetail?.TemplatePath;
                    break;
            }
            return newQWDocument;
        }
    }

    /// <summary>
    /// Repository bound to one application file path, which both derives the database connection
    /// and is stamped on every returned QWDocument. Each public method opens and disposes its own
    /// context and returns failures as OperationResult values instead of throwing for expected
    /// cases.
    /// </summary>
    public class QWDocumentRepository
    {
        /// <summary>
        /// Built on first use from the application file path and cached, which is why it is not
        /// readonly.
        /// </summary>
        private string _connectionString;
        private readonly string _qwApplicationFilePath;
        /// <summary>
        /// Two loggers for the same type. The one constructed with the extra true argument is
        /// passed to every ExecutionTimer, while _logger carries this class's warning and debug
        /// messages.
        /// </summary>
        private static readonly QWLogger _timingLogger = new(typeof(QWDocumentRepository), true);
        private static readonly QWLogger _logger = new(typeof(QWDocumentRepository));
        public QWDocumentRepository(string qwApplicationFilePath)
        {
            _qwApplicationFilePath = qwApplicationFilePath;
        }

        private string ConnectionString
        {
            get
            {
                if (string.IsNullOrWhiteSpace(_connectionString))
                {
                    _connectionString = PELTENOR.Data.QWApplicationDbContext.BuildConnectionString(_qwApplicationFilePath);
                }
                return _connectionString;
            }
        }

        /// <summary>
        /// Records a run of a document. The database lookup only supplies the document id, and when
        /// no row has that name Guid.Empty is sent rather than failing. The context is opened
        /// read-only because nothing is saved here.
        /// </summary>
        public OperationResult RecordDocumentRun(QWDocument document, string outputPath, string source)
        {
            return new ExecutionTimer(_timingLogger, nameof(RecordDocumentRun))
                .Using(logger =>
                {
                    using var dbContext = QWDbContextFactory.CreateApplication(ConnectionString, readOnly: true, migrate: true);

                    // SingleOrDefault throws if two rows share a name, so names are expected to be
                    // unique.
                    Guid? databaseDocumentID = dbContext.Documents.SingleOrDefault(d => d.Name == document.Name)?.DocumentId;
                    var applicationUncPath = FileUtils.ToUncPath(_qwApplicationFilePath);

                    var dispatcher = new DomainEventDispatcher();
                    // The event's source field is the executing process file name. The caller's
                    // source argument goes into the document name instead, so a document "Invoice"
                    // run with source "Ribbon" is logged as "Invoice [Source: Ribbon]".
                    dispatcher.Dispatch(new DocumentRunDomainEvent(
                        occurredAtUtc: DateTime.UtcNow,
                        actorUserName: Environment.UserName,
                        applicationPath: applicationUncPath,
                        documentId: databaseDocumentID ?? Guid.Empty,
                        sourceDocumentName: document.Name + " [Source: " + source + "]",
                        sourceTemplatePath: FileUtils.ToUncPath(document.TemplatePath),
                        outputDocumentPath: FileUtils.ToUncPath(outputPath),
                        viewName: document.ApplicationView,
                        source: FileUtils.GetExecutingProcessFileName()
                    ), CancellationToken.None);

                    return OperationResult.Ok("");
                });

        }

        /// <summary>
        /// Returns every document together with a last-modified time, taken from the audit log or,
        /// failing that, from the document history.
        /// </summary>
        public IReadOnlyList<QWDocument> GetDocuments()
        {
            return new ExecutionTimer(_timingLogger, nameof(GetDocuments))
                .Using(logger =>
                {
                    // The shared options supply the connection settings for the audit log, which
                    // uses its own context next to the application context.
                    var options = PELTENOR.Core.Configuration.Options.SharedConfigOptions.Create();

                    List<QWDocument> qwDocumentList = new List<QWDocument>();

                    using (var dbContext = QWDbContextFactory.CreateApplication(ConnectionString, readOnly: true, migrate: true))
                    using (var auditLogDbContext = QWDbContextFactory.CreateAuditLog(options.Connections, _qwApplicationFilePath,
                        readOnly: true, migrate: true))
                    {
                        // Only DocumentTemplateDetail is included, so definition details are not
                        // loaded eagerly here. ToList finishes the document query before the loop,
                        // and one of the per-document queries below runs on the same context.
                        foreach (var document in dbContext.Documents.Include(d => d.DocumentTemplateDetail).ToList())
                        {

                            var qwDocument = document.ToQWDocument();
                            qwDocument.ApplicationFileName = _qwApplicationFilePath;
                            // Try audit log first, then document history
                            DateTime? lastModified = null;

                            // The cast to DateTime? makes FirstOrDefault return null when no audit
                            // row exists, instead of DateTime.MinValue, so the history fallback
                            // below can trigger.
                            lastModified = auditLogDbContext.DocumentAuditLogs.Where(x => x.DocumentId == document.DocumentId)
                                .OrderByDescending(d => d.OccurredAtUtc).Select(d => (DateTime?)d.OccurredAtUtc).FirstOrDefault();

                            if (lastModified == null)
                            {
                                lastModified = dbContext.DocumentHistories.Where(x => x.DocumentId == document.DocumentId)
                                    .OrderByDescending(d => d.CreatedDateUtc).Select(d => (DateTime?)d.CreatedDateUtc).FirstOrDefault();
                            }

                            // When neither source has a row, LastModifiedUtc keeps the value
                            // QWDocument starts with.
                            if (lastModified != null)
                            {
                                qwDocument.LastModifiedUtc = lastModified.Value;
                            }
                            qwDocumentList.Add(qwDocument);
                        }
                    }
                    return qwDocumentList;
                });
        }

        /// <summary>
        /// Returns null for a blank name or when no row matches. Both details are included so that
        /// ToQWDocument can fill whichever one the stored type needs.
        /// </summary>
        public QWDocument FindDocument(string documentName)
        {
            return new ExecutionTimer(_timingLogger, nameof(FindDocument))
                .Using(logger =>
                {
                    if (string.IsNullOrWhiteSpace(documentName))
                        return null;

                    using var dbContext = QWDbContextFactory.CreateApplication(ConnectionString, readOnly: true, migrate: true);
                    var document = dbContext.Documents.Include(d => d.DocumentDefinitionDetail).Include(d => d.DocumentTemplateDetail).SingleOrDefault(d => d.Name == documentName);

                    var qwDocument = document?.ToQWDocument();
                    if (qwDocument != null)
                    {
                        qwDocument.ApplicationFileName = _qwApplicationFilePath;
                    }

                    return qwDocument;
                });

        }

        /// <summary>
        /// A blank name returns false without opening a context. Otherwise the name comparison runs
        /// in the database, so case sensitivity follows its collation.
        /// </summary>
        public bool DocumentExists(string documentName)
        {
            return new ExecutionTimer(_timingLogger, nameof(DocumentExists))
                .Using(logger =>
                {
                    if (string.IsNullOrWhiteSpace(documentName))
                        return false;

                    using var dbContext = QWDbContextFactory.CreateApplication(ConnectionString, readOnly: true, migrate: true);
                    return dbContext.Documents.Any(d => d.Name == documentName);

                });
        }

        /// <summary>
        /// Changes only the Name column of the row found under oldName; blank names and an unknown
        /// oldName come back as failures.
        /// </summary>
        public OperationResult RenameDocument(string oldName, string newName)
        {
            return new ExecutionTimer(_timingLogger, nameof(RenameDocument))
                .Using(logger =>
                {
                    if (string.IsNullOrWhiteSpace(oldName) || string.IsNullOrWhiteSpace(newName))
                        return OperationResult.Fail("Missing Old or New document name.");
                    // This check ignores case, so renaming "Report" to "REPORT" is refused even
                    // though the database lookup itself may be case-sensitive.
                    if (oldName.Equals(newName, StringComparison.InvariantCultureIgnoreCase))
                        return OperationResult.Fail("Old and new document names are the same.");

                    using var dbContext = QWDbContextFactory.CreateApplication(ConnectionString, readOnly: false, migrate: true);
                    var document = dbContext.Documents.SingleOrDefault(d => d.Name == oldName);
                    if (document == null)
                    {
                        _logger.LogWarning("[{name}], Document {oldName} not found for renaming.", nameof(RenameDocument), oldName);
                        return OperationResult.Fail("Document '" + oldName + "' not found.");
                    }
                    _logger.LogDebug("[{name}], Renaming document from {oldName} to {newName}", nameof(RenameDocument), oldName, newName);
                    // The entity is tracked by this writable context, so SaveChanges writes the
                    // new name.
                    document.Name = newName;
                    dbContext.SaveChanges();
                    return OperationResult.Ok("");
                });
        }

        /// <summary>
        /// Stores a copy of a document under the first free numbered name. Both details are
        /// included so that the clone can carry the definition or template.
        /// </summary>
        public OperationResult PublishDuplicateOfDocument(string documentName)
        {
            return new ExecutionTimer(_timingLogger, nameof(PublishDuplicateOfDocument))
                .Using(logger =>
                {

                    if (string.IsNullOrWhiteSpace(documentName))
                    {
                        _logger.LogWarning($"[{{name}}],Missing Document name.", nameof(PublishDuplicateOfDocument));
                        return OperationResult.Fail("Missing Document name.");
                    }

                    using var dbContext = QWDbContextFactory.CreateApplication(ConnectionString, readOnly: false, migrate: true);
                    var document = dbContext.Documents.Include(d => d.DocumentDefinitionDetail).Include(d => d.DocumentTemplateDetail).SingleOrDefault(d => d.Name == documentName);
                    if (document == null)
                    {
                        _logger.LogWarning("[{name}], Document {documentName} not found for duplication.", nameof(PublishDuplicateOfDocument), documentName);
                        return OperationResult.Fail("Document '" + documentName + "' not found.");
                    }
                    // The name of the clone returned by DocumentCloner is used as the base for the
                    // numbered name built below.
                    var cloner = new DocumentCloner(document);
                    var newDocument = cloner.Clone();
                    {
                        // The counter starts at 1 and grows until no row has the candidate name.
                        // For base "Report" with "Report (1)" and "Report (2)" taken, the loop
                        // tries (1), then (2), and settles on "Report (3)", issuing one query per
                        // try.
                        int counter = 1;
                        var originalNewDocumentNameWithoutCounter = newDocument.Name;
                        newDocument.Name = originalNewDocumentNameWithoutCounter + " (" + counter + ")"; // Set the new name
                                                                                                         // Ensure the new document name is unique by checking existing documents
                        while (dbContext.Documents.Any(d => d.Name == newDocument.Name))
                        {
                            counter++;
                            newDocument.Name = originalNewDocumentNameWithoutCounter + " (" + counter + ")"; // Set the new name
                        }
                    }
                    // The clone is added as a new row, so the source document is left unchanged.
                    dbContext.Documents.Add(newDocument);
                    dbContext.SaveChanges();

                    _logger.LogDebug("[{name}], Duplicated document {documentName} to {newDocumentName}", nameof(PublishDuplicateOfDocument), documentName, newDocument.Name);
                    return OperationResult.Ok("");
                });
        }

        /// <summary>
        /// Publishes by name as an upsert: a new name adds a row, and an existing name has its row
        /// updated in place.
        /// </summary>
        public OperationResult PublishDocument(QWDocument document)
        {
            return new ExecutionTimer(_timingLogger, nameof(PublishDocument))
                .Using(logger =>
                {

                    if (document == null)
                        return OperationResult.Fail("Missing Document.");

                    // Mapping happens before the context opens. The mapped entity is either added
                    // as the new row or used only as the source of values for the existing one.
                    var dbDocument = document.ToDocument();
                    using var dbContext = QWDbContextFactory.CreateApplication(ConnectionString, readOnly: false, migrate: true);
                    // Both details are included so that UpdateFromDocument sees the existing
                    // detail rows and can modify them instead of attaching new ones.
                    var existingDocument = dbContext.Documents.Include(d => d.DocumentDefinitionDetail).Include(d => d.DocumentTemplateDetail).SingleOrDefault(d => d.Name == dbDocument.Name);
                    if (existingDocument == null)
                    {
                        _logger.LogDebug("[{name}], Adding new document: {documentName}", nameof(PublishDocument), dbDocument.Name);
                        dbContext.Documents.Add(dbDocument);
                    }
                    else
                    {
                        _logger.LogDebug("[{name}], Updating existing document: {documentName}", nameof(PublishDocument), dbDocument.Name);
                        // Merging into the tracked row keeps its key and detail rows. In this
                        // branch dbDocument is never attached to the context.
                        existingDocument.UpdateFromDocument(dbDocument);
                    }

                    dbContext.SaveChanges();
                    return OperationResult.Ok("");
                });
        }

        /// <summary>
        /// Deletes the row with the given name and reports a failure when no row matches. What
        /// happens to its detail rows depends on the context's relationship setup.
        /// </summary>
        public OperationResult UnpublishDocument(string documentName)
        {
            return new ExecutionTimer(_timingLogger, nameof(UnpublishDocument))
                .Using(logger =>
                {
                    using var dbContext = QWDbContextFactory.CreateApplication(ConnectionString, readOnly: false, migrate: true);
                    // Unlike the other methods there is no blank-name check, so a blank name
                    // simply finds no row and returns the not-found failure.
                    var document = dbContext.Documents.SingleOrDefault(d => d.Name == documentName);
                    if (document == null)
                    {
                        _logger.LogWarning("[{name}], Document {documentName} not found for unpublishing.", nameof(UnpublishDocument), documentName);
                        return OperationResult.Fail("Document '" + documentName + "' not found.");
                    }
                    _logger.LogDebug("[{name}], Removing document: {documentName}", nameof(UnpublishDocument), documentName);
                    dbContext.Documents.Remove(document);
                    dbContext.SaveChanges();

                    return OperationResult.Ok("");
                });
        }
    }
}
