/*
 * Describes one authentication attempt as a domain event and hands it to the message queue. The
 * constructor stores the values and trims ApplicationPath. It then fills in the view name,
 * application and source when the caller left them blank. The handler only enqueues the finished
 * event for a publishing task.
 */
using System;
using System.Threading;

using PELTENOR.Core.Infrastructure.Domain;
using PELTENOR.Logging;
using PELTENOR.Shared;

namespace PELTENOR.Core.Features.Users.Events
{
    public sealed class AuthenticationDomainEvent : IDomainEvent
    {
        public AuthenticationDomainEvent(
            DateTime occurredAtUtc,
            string authenticationType,
            string targetUserName,
            int? targetUserId,
            bool isSuccessful,
            string failureReason,
            string? source = null,
            string? application = null,
            string? applicationPath = null,
            string? viewName = null
            )
        {
            // PublishedAtUtc is stamped when the event is built, separately from the caller's
            // OccurredAtUtc.
            PublishedAtUtc = DateTimeOffset.UtcNow;
            OccurredAtUtc = occurredAtUtc;
            TargetUserName = targetUserName;
            TargetUserId = targetUserId;
            AuthenticationType = authenticationType;
            IsSuccessful = isSuccessful;
            FailureReason = failureReason;
            Source = source;
            Application = application;
            ApplicationPath = applicationPath?.Trim();
            ViewName = viewName;

            // Runs last because it reads the trimmed ApplicationPath and the caller's Application,
            // ViewName and Source.
            SetDefaults();
        }

        public DateTimeOffset PublishedAtUtc { get; }
        public DateTime OccurredAtUtc { get; }
        public string TargetUserName { get; }
        public int? TargetUserId { get; }
        public string AuthenticationType { get; }
        public bool IsSuccessful { get; }
        public string FailureReason { get; }
        public string? Source { get; private set; }
        public string? Application { get; private set; }
        public string? ApplicationPath { get; private set; }
        public string? ViewName { get; private set; }

        /// <summary>
        /// Example: ApplicationPath 'app.exe [Main]' with no ViewName has '[' at index 8 and a
        /// length of 14. ViewName becomes 'Main' (4 characters from index 9), and ApplicationPath
        /// becomes 'app.exe'. The path is split before Application is derived, so the bracketed
        /// view never reaches the file name.
        /// </summary>
        private void SetDefaults()
        {
            if(!string.IsNullOrWhiteSpace(ApplicationPath))
            {
                if(string.IsNullOrWhiteSpace(ViewName))
                {
                    // see if there is a view included in the application path
                    // expecting it in the [view] format at the end
                    var viewPart = ApplicationPath.LastIndexOf('[');
                    // viewPart > 0 skips a path that starts with '[', and viewPart < Length - 2
                    // skips empty brackets such as 'app.exe []'.
                    if(viewPart > 0 && ApplicationPath.EndsWith("]", StringComparison.Ordinal) && viewPart < ApplicationPath.Length - 2)
                    {
                        ViewName = ApplicationPath.Substring(viewPart + 1, ApplicationPath.Length - viewPart - 2);
                        // TrimEnd with an empty array strips trailing whitespace, which removes
                        // the space before the bracket.
                        ApplicationPath = ApplicationPath[..viewPart].TrimEnd([]);
                    }
                }

                if(string.IsNullOrWhiteSpace(Application))
                {
                    Application = FileUtils.SafeGetFileName(ApplicationPath);
                }
            }

            // Without a caller-supplied source, the running process's file name is used.
            if(string.IsNullOrWhiteSpace(Source))
            {
                Source = FileUtils.GetExecutingProcessFileName();
            }
        }
    }

    public sealed class AuthenticationDomainEventHandler : DomainEventHandler<AuthenticationDomainEvent>
    {
        private static readonly QWLogger _timingLogger = new(typeof(AuthenticationDomainEventHandler));

        /// <summary>
        /// Returns Ok as soon as Enqueue returns; this handler does no publishing itself.
        /// </summary>
        public override OperationResult Handle(AuthenticationDomainEvent domainEvent, CancellationToken ct)
        {
            return new ExecutionTimer(_timingLogger, nameof(Handle)).Using(timer =>
            {
                // all we need to do is enqueue it
                PELTENOR.Core.Infrastructure.Messaging.QWMessageQueue.Enqueue(
                    new PELTENOR.Core.Features.Users.Tasks.PublishAuthenticationTaskOptions()
                    {
                        AuthenticationEvent = domainEvent
                    });

                return OperationResult.Ok("");
            });
        }
    }
}
