/*
 * Domain event contract, exposing only the UTC time each event was published.
 */
using System;

namespace PELTENOR.Core.Infrastructure.Domain
{
    public interface IDomainEvent
    {
        DateTimeOffset PublishedAtUtc { get; }
    }
}
