/*
 * Turns added, modified and deleted User entities into UserChangeDomainEvent dispatches for user
 * history. Only QWDbContext instances that are not read-only are handled, and all events from one
 * call share a version-7 UUID change id. An addition produces one event per property, a
 * modification one event per changed property, and a deletion a single event. GetFieldValue
 * renders each value, masking password fields and listing flag labels.
 */
using Microsoft.EntityFrameworkCore;
using Microsoft.EntityFrameworkCore.ChangeTracking;
using PELTENOR.Data;
using PELTENOR.Data.Models;
using PELTENOR.Core.Infrastructure.Domain;
using PELTENOR.Core.Infrastructure;
using PELTENOR.Shared;

namespace PELTENOR.Core.Features.Users.Events
{
  public class UserOnSaveChangesInterceptor : IQWSaveChangesInterceptor
  {
    public void OnChangesSaved(QWBaseDBContext context)
    {
      if (context is not QWDbContext dbContext) { return; }

      RecordUserChanges(dbContext);
    }

    private void RecordUserChanges(QWDbContext context)
    {
      if (context.ReadOnly)
      {
        return;
      }

      List<EntityEntry<User>> modifiedEntries = context.ChangeTracker
      .Entries<User>()
      .Where(entry => entry.State == EntityState.Added ||
                    entry.State == EntityState.Modified ||
                    entry.State == EntityState.Deleted)
      .ToList();

      if (modifiedEntries.Count < 1) { return; }

      Guid changeId = Uuid.NewUuidV7();

      // Each entry goes to exactly one recorder by its state; the filter above lets no other state
      // reach the switch.
      foreach (var entry in modifiedEntries)
      {
        switch (entry.State)
        {
          case EntityState.Added:
            {
              RecordNewUserHistory(entry, changeId);
              break;
            }
          case EntityState.Modified:
            {
              RecordModifiedUserHistory(entry, changeId);
              break;
            }
          case EntityState.Deleted:
            {
              RecordDeletedUserHistory(entry, changeId);
              break;
            }
        }
      }
    }

    /// <summary>
    /// A deletion yields one event with the literal Deleted where the modified path puts the
    /// property name, and with null old and new values.
    /// </summary>
    private void RecordDeletedUserHistory(EntityEntry<User> entry, Guid changeId)
    {
      User entity = entry.Entity;

      DateTime now = DateTime.UtcNow;

      new DomainEventDispatcher().Dispatch(new UserChangeDomainEvent(
        now,
        changeId,
        "Deleted",
        entity.UserName,
        entity.UserID,
        Environment.UserName,
        "Deleted",
        null,
        null,
        FileUtils.GetExecutingProcessFileName()), 
        CancellationToken.None);
    }

    private void RecordModifiedUserHistory(EntityEntry<User> entry, Guid changeId)
    {
      User entity = entry.Entity;

      DateTime now = DateTime.UtcNow;
      bool dateChanged = false;

      var domainEvents = new List<UserChangeDomainEvent>();

      foreach (var property in entry.OriginalValues.Properties)
      {
        var oldValue = entry.OriginalValues[property]?.ToString();
        var newValue = entry.CurrentValues[property]?.ToString();

        if (oldValue is null && newValue is null) { continue; }

        // Exclude properties that should not be recorded in history
        if (ExcludeFromHistory(property.Name)) { continue; }

        // A property counts as changed when one side is null or when the two strings differ
        // ignoring case under the invariant culture. For example, "Smith" to "SMITH" records
        // nothing, while null to "Smith" records an event.
        if (oldValue == null || newValue == null
          || !oldValue.Equals(newValue, StringComparison.InvariantCultureIgnoreCase))
        {
          dateChanged = true;

          UserChangeDomainEvent @event = new(
            now,
            changeId,
            "Modified",
            entity.UserName,
            entity.UserID,
            Environment.UserName,
            property.Name,
            GetFieldValue(property.Name, oldValue),
            GetFieldValue(property.Name, newValue),
            FileUtils.GetExecutingProcessFileName());

          domainEvents.Add(@event);
        }
      }

      // LastModifiedDate is stamped only when at least one compared property changed. Because it
      // is excluded from comparison, this assignment adds no event.
      if (dateChanged) { entity.LastModifiedDate = now; }

      // Dispatch all domain events
      var dispatcher = new DomainEventDispatcher();
      // Events are gathered first and dispatched only after the loop and the timestamp update have
      // finished.
      foreach (var evt in domainEvents)
      {
        dispatcher.Dispatch(evt, CancellationToken.None);
      }
    }

    private void RecordNewUserHistory(EntityEntry<User> entry, Guid changeId)
    {
      User entity = entry.Entity;

      DateTime now = DateTime.UtcNow;

      // Both dates are set to the same instant before the per-property events are built.
      entity.CreatedDate = now;
      entity.LastModifiedDate = now;

      // Every property in CurrentValues is reported, including null ones (rendered as an empty
      // string) and those ExcludeFromHistory would skip. Each event uses a fresh dispatcher.
      foreach (var property in entry.CurrentValues.Properties)
      {
        var currentValue = entry.CurrentValues[property];

        new DomainEventDispatcher().Dispatch(new UserChangeDomainEvent(
          now,
          changeId,
          "Added",
          entity.UserName,
          entity.UserID,
          Environment.UserName,
          property.Name,
          null,
          GetFieldValue(property.Name, currentValue),
          FileUtils.GetExecutingProcessFileName()), 
          CancellationToken.None);
      }
    }

    private string GetFieldValue(string fieldName, object? value)
    {
      // Null and DBNull give an empty string before masking is checked, so an unset password
      // appears empty rather than as ***.
      if (value == null || value == DBNull.Value) { return string.Empty; }

      if (IsFieldProtected(fieldName)) { return "***"; }

      switch (fieldName)
      {
        // Each flag field is converted with Convert.ToInt32, cast to its enum, and turned into
        // labels by EnumExtensions.GetFlagValues, which are then joined with a comma and space.
        // Permissions also supplies a label function, and both Permissions and Authentications
        // pass their All value.
        case "Permissions":
          {
            var flagValue = Convert.ToInt32(value);
            var labels = EnumExtensions.GetFlagValues<SecurityPermissionFlags>(
              (SecurityPermissionFlags)flagValue,
              SecurityFlagsExtensions.GetPermissionLabel,
              SecurityPermissionFlags.All);

            return string.Join(", ", labels);
          }
        case "Roles":
          {
            var flagValue = Convert.ToInt32(value);
            var labels = EnumExtensions.GetFlagValues<SecurityRoleFlags>(
              (SecurityRoleFlags)flagValue);

            return string.Join(", ", labels);
          }
        case "Authentications":
          {
            var flagValue = Convert.ToInt32(value);
            var labels = EnumExtensions.GetFlagValues<SecurityAuthenticationFlags>(
              (SecurityAuthenticationFlags)flagValue,
              SecurityAuthenticationFlags.All);

            return string.Join(", ", labels);
          }
        default:
          {
            return value.ToString()!;
          }
      }
    }

    /// <summary>
    /// Determines if a field value should be protected/masked in history
    /// </summary>
    private bool IsFieldProtected(string fieldName)
    {
      // Matches only these two exact names, ignoring case, so PASSWORD is masked but a name such
      // as OldPassword is not.
      return fieldName.Equals("Password", StringComparison.InvariantCultureIgnoreCase)
        || fieldName.Equals("PasswordSalt", StringComparison.InvariantCultureIgnoreCase);
    }

    /// <summary>
    /// Determines if a property should be excluded from history recording
    /// </summary>
    private bool ExcludeFromHistory(string propertyName)
    {
      // Exclude date properties
      return propertyName.Equals("LastModifiedDate", StringComparison.InvariantCultureIgnoreCase)
        || propertyName.Equals("LastLoginDate", StringComparison.InvariantCultureIgnoreCase);
    }

    /// <summary>
    /// Nothing happens before the save; all recording is done in OnChangesSaved.
    /// </summary>
    public void OnSavingChanges(QWBaseDBContext context) { }
  }
}
