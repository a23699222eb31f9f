/*
 * Writes one authentication audit record to the audit log database per handled message.
 * PublishAuthenticationQWMessage takes options on the topic "authentication.publish" and runs
 * PublishAuthenticationTask. That task copies the event into an AuthenticationAuditLog and saves
 * it while holding a DbExclusiveFileLock. Execute returns a completed task.
 */
using System;
using PELTENOR.Core.Configuration.Options;
using PELTENOR.Core.Data;
using PELTENOR.Core.Features.Users.Events;
using PELTENOR.Data.AuditLogModels;
using PELTENOR.Logging;
using static System.Environment;

namespace PELTENOR.Core.Features.Users.Tasks
{
	public sealed class PublishAuthenticationTask
	{
		private static readonly QWLogger _logger = new QWLogger(typeof(PublishAuthenticationTask));
		private static readonly QWLogger _timingLogger = new QWLogger(typeof(PublishAuthenticationTask), performanceLogging: true);
		private readonly PublishAuthenticationTaskOptions _options;

		public PublishAuthenticationTask(PublishAuthenticationTaskOptions options)
		{
			// Null options fail here at construction, so Execute can rely on _options being set.
			_options = options ?? throw new ArgumentNullException(nameof(options));
		}

		/// <summary>
		/// Execute the task to publish the authentication event to the audit log database
		/// </summary>
		public System.Threading.Tasks.Task Execute()
		{
			// With no event, a warning is logged and no database context is opened.
			if (_options.AuthenticationEvent == null)
			{
				_logger.LogWarning("[{name}] No authentication event data to process", nameof(Execute));
				return System.Threading.Tasks.Task.CompletedTask;
			}

			new ExecutionTimer(_timingLogger, nameof(Execute)).Using(logger =>
			{
				// Each run builds its connections from a fresh SharedConfigOptions.Create, with
				// the shared cache off and SQL logging on. The lock is taken after the context and
				// released before it, because nested using blocks dispose in reverse order, so
				// SaveChanges runs while the lock is held.
				using (var context = QWDbContextFactory.CreateAuditLog(SharedConfigOptions.Create().Connections, useSharedCache: false, enableSqlLogging: true))
				using (DbExclusiveFileLock.AcquireWhenSingleWriterEnforced(context, TimeSpan.FromMinutes(5), TimeSpan.FromSeconds(1)))
				{
					_logger.LogInfo(
							"[{name}] Publishing authentication event for UserName: {userName}",
							nameof(Execute),
							_options.AuthenticationEvent.TargetUserName);

					// MachineName is the host running this task, not necessarily where the event
					// happened. Source falls back to "PublishAuthenticationTask" when the event
					// has none.
					var auditRecord = new AuthenticationAuditLog
					{
						TargetUserName = _options.AuthenticationEvent.TargetUserName,
						TargetUserId = _options.AuthenticationEvent.TargetUserId,
						AuthenticationType = _options.AuthenticationEvent.AuthenticationType,
						OccurredAtUtc = _options.AuthenticationEvent.OccurredAtUtc,
						MachineName = MachineName,
						IsSuccessful = _options.AuthenticationEvent.IsSuccessful,
						FailureReason = _options.AuthenticationEvent.FailureReason,
						Source = _options.AuthenticationEvent.Source ?? nameof(PublishAuthenticationTask),
						Application = _options.AuthenticationEvent.Application,
						ApplicationPath = _options.AuthenticationEvent.ApplicationPath,
						ViewName = _options.AuthenticationEvent.ViewName
					};

					context.AuthenticationAuditLogs.Add(auditRecord);
					// Each call inserts exactly one row.
					context.SaveChanges();
				}
			});

			return System.Threading.Tasks.Task.CompletedTask;
		}
	}

	public sealed class PublishAuthenticationQWMessage : Core.Infrastructure.Messaging.QWMessageHandlerBase<PublishAuthenticationTaskOptions>
	{
		public const string TopicKey = "authentication.publish";

		public override string Topic => TopicKey;

		protected override void Handle(PublishAuthenticationTaskOptions options)
		{
			var task = new PublishAuthenticationTask(options);
			// The task from Execute is discarded; Execute returns a task that is already complete.
			_ = task.Execute();
		}
	}

	public sealed class PublishAuthenticationTaskOptions : Core.Infrastructure.Messaging.QWMessageTaskOptionsBase
	{
		/// <summary>
		/// Ties the options to the handler's topic, so a message carrying them is routed to
		/// PublishAuthenticationQWMessage.
		/// </summary>
		public override string Topic => PublishAuthenticationQWMessage.TopicKey;
		public AuthenticationDomainEvent AuthenticationEvent { get; set; }
	}
}
