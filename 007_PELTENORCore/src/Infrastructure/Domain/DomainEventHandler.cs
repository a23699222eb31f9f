using PELTENOR.Shared;
using System;
using System.Threading;

namespace PELTENOR.Core.Infrastructure.Domain
{
    /// <summary>
    /// CanHandle filters by event type before Handle is called with the base type.
    /// </summary>
    public interface IDomainEventHandler
    {
        // Called by the dispatcher. Returns true if this handler handles the given event type.
        bool CanHandle(Type eventType);
        OperationResult Handle(IDomainEvent domainEvent, CancellationToken ct);
    }

    public interface IDomainEventHandler<in TEvent> : IDomainEventHandler
        where TEvent : IDomainEvent
    {
        new OperationResult Handle(TEvent domainEvent, CancellationToken ct);
    }

    // Convenient non-generic API (used by dispatcher)
    public abstract class DomainEventHandler<TEvent> : IDomainEventHandler<TEvent>
        where TEvent : IDomainEvent
    {
        public abstract OperationResult Handle(TEvent domainEvent, CancellationToken ct);

        /// <summary>
        /// Also true for subtypes of TEvent, so a handler receives derived events too.
        /// </summary>
        public bool CanHandle(Type eventType) => typeof(TEvent).IsAssignableFrom(eventType);

        /// <summary>
        /// The cast cannot fail when CanHandle was checked first.
        /// </summary>
        public OperationResult Handle(IDomainEvent domainEvent, CancellationToken ct) =>
            Handle((TEvent)domainEvent, ct);
    }
}
