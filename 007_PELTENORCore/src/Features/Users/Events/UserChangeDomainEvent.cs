/*
 * Carries one field-level change to a user, with the old and new values as strings, and queues it
 * for publishing. The event is immutable after construction. The handler wraps it in
 * PublishUserChangesTaskOptions for the message queue.
 */
using System;
using System.Threading;

using PELTENOR.Core.Infrastructure.Domain;
using PELTENOR.Logging;
using PELTENOR.Shared;

namespace PELTENOR.Core.Features.Users.Events
{
    public sealed class UserChangeDomainEvent : IDomainEvent
    {
        /// <summary>
        /// All values are stored as given, with no defaults filled in; only PublishedAtUtc is
        /// computed, from the clock at construction. ChangeId comes from the caller, so a caller
        /// may give several field changes the same id.
        /// </summary>
        public UserChangeDomainEvent(
            DateTime occurredAtUtc,
            Guid changeId,
            string changeType,
            string targetUserName,
            int? targetUserId,
            string actorUserName,
            string fieldName,
            string oldValue,
            string newValue,
            string? source = null
            )
        {
            PublishedAtUtc = DateTimeOffset.UtcNow;
            ChangeId = changeId;
            TargetUserName = targetUserName;
            ChangeType = changeType;
            OccurredAtUtc = occurredAtUtc;
            ActorUserName = actorUserName;
            FieldName = fieldName;
            TargetUserId = targetUserId;
            OldValue = oldValue;
            NewValue = newValue;
            Source = source;
        }

        public DateTimeOffset PublishedAtUtc { get; }
        /// <summary>
        /// OccurredAtUtc is a DateTime taken as given, so its Kind is whatever the caller passed.
        /// </summary>
        public DateTime OccurredAtUtc { get; }
        public Guid ChangeId { get; }
        public string TargetUserName { get; }
        public int? TargetUserId { get; }
        public string ChangeType { get; }
        public string ActorUserName { get; }
        public string FieldName { get; }
        public string OldValue { get; }
        public string NewValue { get; }
        public string? Source { get; }
    }

    public sealed class UserChangeDomainEventHandler : DomainEventHandler<UserChangeDomainEvent>
    {
        private static readonly QWLogger _timingLogger = new(typeof(UserChangeDomainEventHandler));

        /// <summary>
        /// Timed by ExecutionTimer. It returns Ok once the event is handed to
        /// QWMessageQueue.Enqueue and does no publishing itself.
        /// </summary>
        public override OperationResult Handle(UserChangeDomainEvent domainEvent, CancellationToken ct)
        {
            return new ExecutionTimer(_timingLogger, nameof(Handle)).Using(timer =>
            {
                // all we need to do is enqueue it
                PELTENOR.Core.Infrastructure.Messaging.QWMessageQueue.Enqueue(
                    new PELTENOR.Core.Features.Users.Tasks.PublishUserChangesTaskOptions()
                    {
                        UserChangeEvent = domainEvent
                    }
                    );

                return OperationResult.Ok("");
            });
        }
    }
}
