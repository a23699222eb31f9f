/*
 * Writes one user change audit record to the audit log database per handled message.
 * PublishUserChangesQWMessage takes options on the topic "userchanges.publish" and runs
 * PublishUserChangesTask. That task copies the event, including field name and old and new values,
 * into a UserAuditLog and saves it while holding a DbExclusiveFileLock. Execute returns a
 * completed task.
 */
using System;
using PELTENOR.Core.Configuration.Options;
using PELTENOR.Core.Data;
using PELTENOR.Core.Features.Users.Events;
using PELTENOR.Core.Infrastructure.Messaging;
using PELTENOR.Data.AuditLogModels;
using PELTENOR.Logging;
using static System.Environment;

namespace PELTENOR.Core.Features.Users.Tasks
{
	public sealed class PublishUserChangesTask
	{
		private static readonly QWLogger _logger = new QWLogger(typeof(PublishUserChangesTask));
		private static readonly QWLogger _timingLogger = new QWLogger(typeof(PublishUserChangesTask), performanceLogging: true);
		private readonly PublishUserChangesTaskOptions _options;

		public PublishUserChangesTask(PublishUserChangesTaskOptions options)
		{
			// Null options fail here at construction, so Execute can rely on _options being set.
			_options = options ?? throw new ArgumentNullException(nameof(options));
		}

		/// <summary>
		/// Execute the task to publish the change to the audit log database
		/// </summary>
		public System.Threading.Tasks.Task Execute()
		{
			// With no event, a warning is logged and no database context is opened.
			if (_options.UserChangeEvent == null)
			{
				_logger.LogWarning("[{name}] No user change event data to process", nameof(Execute));
				return System.Threading.Tasks.Task.CompletedTask;
			}

			new ExecutionTimer(_timingLogger, nameof(Execute)).Using(logger =>
			{
				// Each run builds its connections from a fresh SharedConfigOptions.Create, with
				// the shared cache off and SQL logging on. The lock is released before the context
				// is disposed, so the insert and SaveChanges both happen while it is held.
				using (var context = QWDbContextFactory.CreateAuditLog(SharedConfigOptions.Create().Connections, useSharedCache: false, enableSqlLogging: true))
				using (DbExclusiveFileLock.AcquireWhenSingleWriterEnforced(context, TimeSpan.FromMinutes(5), TimeSpan.FromSeconds(1)))
				{
					_logger.LogInfo(
					"[{name}] Publishing user change event for UserName: {userName}, ChangeType: {changeType}",
					nameof(Execute),
					_options.UserChangeEvent.TargetUserName,
					_options.UserChangeEvent.ChangeType);

					// MachineName is the host running this task. Source falls back to
					// "PublishUserChangesTask" when the event has none. ChangeId is copied as
					// given.
					var auditRecord = new UserAuditLog
					{
						ChangeId = _options.UserChangeEvent.ChangeId,
						TargetUserName = _options.UserChangeEvent.TargetUserName,
						ChangeType = _options.UserChangeEvent.ChangeType,
						OccurredAtUtc = _options.UserChangeEvent.OccurredAtUtc,
						ActorUserName = _options.UserChangeEvent.ActorUserName,
						FieldName = _options.UserChangeEvent.FieldName,
						MachineName = MachineName,
						TargetUserId = _options.UserChangeEvent.TargetUserId,
						OldValue = _options.UserChangeEvent.OldValue,
						NewValue = _options.UserChangeEvent.NewValue,
						Source = _options.UserChangeEvent.Source ?? nameof(PublishUserChangesTask)
					};

					context.UserAuditLogs.Add(auditRecord);
					// Each call inserts exactly one row, recording a single field change.
					context.SaveChanges();
				}
			});

			return System.Threading.Tasks.Task.CompletedTask;
		}
	}

	public sealed class PublishUserChangesQWMessage : QWMessageHandlerBase<PublishUserChangesTaskOptions>
	{
		public const string TopicKey = "userchanges.publish";

		public override string Topic => TopicKey;

		protected override void Handle(PublishUserChangesTaskOptions options)
		{
			var task = new PublishUserChangesTask(options);
			// The task from Execute is discarded; Execute returns a task that is already complete.
			_ = task.Execute();
		}
	}

	public sealed class PublishUserChangesTaskOptions : QWMessageTaskOptionsBase
	{
		/// <summary>
		/// Ties the options to the handler's topic, so a message carrying them is routed to
		/// PublishUserChangesQWMessage.
		/// </summary>
		public override string Topic => PublishUserChangesQWMessage.TopicKey;
		public UserChangeDomainEvent UserChangeEvent { get; set; }
	}
}
