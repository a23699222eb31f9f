/*
 * Routes a domain event to each handler that claims its type, and stops at the first real failure.
 * Handler instances are built once, on first dispatch. The code scans the assembly that declares
 * IDomainEventHandler for concrete implementing types and creates one instance of each through its
 * public parameterless constructor. That shared list then serves all later calls. An exception
 * raised while dispatching is logged and returned as a failed result.
 */
using QW.Logging;
using PELTENOR.Shared;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Threading;

namespace PELTENOR.Core.Infrastructure.Domain
{
    // ---------- Dispatcher ----------
    public sealed class DomainEventDispatcher
    {
        /// <summary>
        /// Handed to ExecutionTimer in Dispatch; _logger below carries the discovery and failure
        /// messages.
        /// </summary>
        private static readonly QWLogger _timingLogger = new QWLogger(typeof(DomainEventDispatcher));
        private static readonly QWLogger _logger = new QWLogger(typeof(DomainEventDispatcher));

        // Lazy init of handler instances
        private static readonly Lazy<IReadOnlyList<IDomainEventHandler>> _handlers =
            new Lazy<IReadOnlyList<IDomainEventHandler>>(DiscoverHandlerInstances, isThreadSafe: true);

        // Discover concrete handler types in this assembly and instantiate them
        private static IReadOnlyList<IDomainEventHandler> DiscoverHandlerInstances()
        {
            // Only this one assembly is scanned, so handlers declared in other assemblies are
            // never discovered.
            var asm = typeof(IDomainEventHandler).Assembly; // adjust if your handlers live elsewhere
            Type[] handlerTypes;

            // When some types fail to load, GetTypes throws ReflectionTypeLoadException, whose
            // Types array holds the loaded types and null in place of the failed ones, hence the
            // null check in the catch.
            try
            {
                handlerTypes = asm.GetTypes()
                    .Where(t => t != null &&
                                !t.IsAbstract &&
                                !t.IsInterface &&
                                typeof(IDomainEventHandler).IsAssignableFrom(t))
                    .ToArray();
            }
            catch (ReflectionTypeLoadException ex)
            {
                // Some types may fail to load; just use what we can
                handlerTypes = ex.Types
                    .Where(t => t != null &&
                                !t.IsAbstract &&
                                !t.IsInterface &&
                                typeof(IDomainEventHandler).IsAssignableFrom(t))
                    .Cast<Type>()
                    .ToArray();
            }

            // The capacity is an upper bound; types skipped below leave the list shorter.
            var list = new List<IDomainEventHandler>(handlerTypes.Length);
            foreach (var type in handlerTypes)
            {
                // Require a public parameterless ctor
                if (type.GetConstructor(Type.EmptyTypes) == null)
                {
                    _logger.LogWarning(
                        "[{name}] Skipping domain event handler type {HandlerType} because it does not have a public parameterless constructor.",
                        nameof(DiscoverHandlerInstances), type.FullName);
                    continue;
                }

                // An exception from a handler's constructor is not caught here. It escapes the
                // Lazy factory, which caches it, so every later Dispatch hits it at
                // _handlers.Value and returns the failed result from the catch below.
                if (Activator.CreateInstance(type) is IDomainEventHandler instance)
                    list.Add(instance);
            }

            return list;
        }

        public OperationResult Dispatch(IDomainEvent domainEvent, CancellationToken ct)
        {
            return new ExecutionTimer(_timingLogger, nameof(Dispatch)).Using(logger =>
            { // Track attempt to dispatch.
                try
                {
                    var eventType = domainEvent.GetType();
                    // Several handlers may run for one event, in the order reflection returned
                    // their types.
                    foreach (var handler in _handlers.Value)
                    {
                        // For DomainEventHandler<TEvent> this is an IsAssignableFrom test, so a
                        // handler for a base event type also receives derived events.
                        if (handler.CanHandle(eventType))
                        {
                            var result = handler.Handle(domainEvent, ct);
                            // A nothing-to-do result is not a failure; the loop moves on to the
                            // next handler.
                            if (!result.Success && !result.IsNothingToDo)
                            {
                                _logger.LogError(
                                    "[{name}] Handler {HandlerType} failed to handle domain event of type {EventType}. Failure: {FailureCode} Error: {Errror}",
                                    nameof(Dispatch), handler.GetType().FullName, eventType.FullName, result.FailureCode, result.Message);
                                // Handlers after the failing one are not run for this event.
                                return result;
                            }
                        }
                    }
                    // Also reached when no handler matches the event type.
                    return OperationResult.Ok("");
                }
                catch (Exception ex)
                {
                    _logger.LogError(
                        ex,
                        "[{name}] An error occurred while dispatching domain event of type {EventType}.",
                        nameof(Dispatch), domainEvent.GetType().FullName);
                    // Only the exception message goes into the result; the full exception is in
                    // the log above.
                    return OperationResult.Fail($"Error occurred: {ex.Message}");
                }
            });
        } // End of 'Dispatch'.
    }
}
