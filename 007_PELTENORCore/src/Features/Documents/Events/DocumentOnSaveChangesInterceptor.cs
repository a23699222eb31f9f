/*
 * Turns tracked changes to documents, and to their definition and template details, into
 * DocumentChangeDomainEvent dispatches, one per qualifying entry. Only QWApplicationDbContext
 * instances that are not read-only take part. All events from one call share a timestamp, a
 * version-7 UUID change id, the derived audit path and the executing process name.
 */
using Microsoft.EntityFrameworkCore;
using Microsoft.EntityFrameworkCore.ChangeTracking;
using PELTENOR.Core.Infrastructure.Domain;
using PELTENOR.Data;
using PELTENOR.Data.ApplicationModels;
using PELTENOR.Shared;

namespace PELTENOR.Core.Features.Documents.Events
{
  public class DocumentOnSaveChangesInterceptor : IQWSaveChangesInterceptor
  {
    public void OnChangesSaved(QWBaseDBContext context)
    {
      if (context is not QWApplicationDbContext dbContext) { return; }

      RecordDocumentChanges(dbContext);
    }

    private void RecordDocumentChanges(QWApplicationDbContext context)
    {
      if (context.ReadOnly)
      {
        return;
      }

      // Entries are matched on their exact CLR type with Contains, so a type derived from one of
      // these is not included.
      var allowedTypes = new[] {
            typeof(Document),
            typeof(DocumentDefinitionDetail),
            typeof(DocumentTemplateDetail)
        };

      List<EntityEntry> modifiedEntries = context.ChangeTracker
      .Entries()
      .Where(entry => (entry.State == EntityState.Added ||
                    entry.State == EntityState.Modified ||
                    entry.State == EntityState.Deleted)
                      && allowedTypes.Contains(entry.Metadata.ClrType))
      .ToList();

      if (modifiedEntries.Count < 1) { return; }

      var path = FileUtils.ToUncPath(context.GetApplicationFromConnectionString());

      // The application path's extension is replaced with QWT, and a trailing 6 is kept:
      // \\srv\apps\Sales.db6 becomes \\srv\apps\Sales.QWT6, while \\srv\apps\Sales.db becomes
      // \\srv\apps\Sales.QWT.
      var group = path.EndsWith("6") ? "6" : "";
      path = Path.ChangeExtension(path, "QWT" + group);

      var dispatcher = new DomainEventDispatcher();
      var now = DateTime.UtcNow;
      var changeId = Uuid.NewUuidV7();

      foreach (var entry in modifiedEntries)
      {
        // The entity state name (Added, Modified or Deleted) is passed as the event's ChangeType.
        // The changeType chosen below (Properties, Definition or Template) ends up in the event's
        // DocumentEntity.
        var actionType = entry.State.ToString();
        var clrType = entry.Entity.GetType().Name;

        // Determine logical change type and owning document_id
        string changeType = "Unknown";

        Document? document = null;

        switch(clrType)
        {
          case "Document":
            changeType = "Properties";
            document = entry.Entity as Document;

            break;
          case "DocumentDefinitionDetail":
            changeType = "Definition";

            if (entry.Entity is not DocumentDefinitionDetail documentDefinitionDetail)
            {
              continue;
            }

            document = documentDefinitionDetail.Document;

            break;

          case "DocumentTemplateDetail":
            changeType = "Template";

            if (entry.Entity is not DocumentTemplateDetail documentTemplateDetail)
            {
              continue;
            }

            document = documentTemplateDetail.Document;

            break;
        }

        // Unknown type for some reason
        if (document is null)
        {
          // Detail entries whose Document navigation is null produce no event, and neither does
          // any other type name.
          continue;
        }

        dispatcher.Dispatch(new DocumentChangeDomainEvent(
          now,
          changeId,
          actionType,
          document.Name,
          document.DocumentId,
          Environment.UserName,
          changeType,
          path,
          FileUtils.GetExecutingProcessFileName()),
          CancellationToken.None);
      }
    }

    public void OnSavingChanges(QWBaseDBContext context)
    {
      
    }
  }
}
