/*
 * Defines two handler contracts. The non-generic one says whether it accepts an event type and
 * handles any IDomainEvent. The generic one handles a single event type.
 */
using System;
using System.Threading;
using PELTENOR.Shared;

namespace PELTENOR.Core.Infrastructure.Domain
{
    public interface IDomainEventHandler
    {
        bool CanHandle(Type eventType);
        OperationResult Handle(IDomainEvent domainEvent, CancellationToken ct);
    }

    public interface IDomainEventHandler<in TEvent> where TEvent : IDomainEvent
    {
        OperationResult Handle(TEvent domainEvent, CancellationToken ct);
    }
}
