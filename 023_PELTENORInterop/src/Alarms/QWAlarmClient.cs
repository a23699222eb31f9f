/*
 * Exposes alarm queries, acknowledgements, comments and alarm calculations to COM callers. Their
 * string and object arguments become core query, command and task objects, and the results come
 * back as COM-friendly arrays, counts, flags and strings. Most public methods build their own
 * query or command for the given application file and run it inside an ExecutionTimer tied to the
 * shared timing logger. They turn exceptions into a logged error plus a neutral return value (an
 * empty array, zero, false, an empty string) or the exception message. CalculateAlarms and
 * CalculateAlarmsForVariables share DoAlarmsCalculation, which calculates the target view itself
 * and then schedules the other views as a task.
 */
using PELTENOR.Core.Configuration.Options;
using PELTENOR.Core.Features.Alarms.Commands;
using PELTENOR.Core.Features.Alarms.Queries;
using PELTENOR.Core.Features.Alarms.Tasks;
using PELTENOR.Core.Infrastructure.Messaging;
using QW.Logging;
using PELTENOR.Shared;
using System;
using System.Globalization;
using System.Linq;
using System.Runtime.InteropServices;
using PELTENOR.LegacyCOM.Interop.QWAccess60;
using PELTENOR.LegacyCOM.Interop.QWRep60;

namespace PELTENOR.Interop.Alarms;

/// <summary>
/// Provide QW alarm functionality to legacy clients.
/// </summary>
[ComVisible(true)]
[Guid("A6ECDE4C-1BAD-4810-83E8-F66BCADCC5FF")]
[ClassInterface(ClassInterfaceType.None)]
public class QWAlarmClient : IQWAlarmClient
{
	/// <summary>
	/// Static, so every instance shares it; it is used only for error entries, while the timing
	/// logger below is what each ExecutionTimer receives.
	/// </summary>
	private static readonly QWLogger _logger = new QWLogger(typeof(QWAlarmClient), false);
	private static readonly QWLogger _timingLogger = new QWLogger(typeof(QWAlarmClient), true);

	/// <summary>
	/// Each public method carries its own explicit dispatch id, and the ids are not in declaration
	/// order, so callers binding by id depend on these exact numbers rather than on member order.
	/// </summary>
	[DispId(1)]
	public IQWAlarm[] GetActiveAlarms(string applicationFile, string viewName)
	{
		// Any exception from the query or the mapping is logged with the application file and view
		// and reported to the caller as an empty array, the same as "no alarms", so callers cannot
		// tell failure from an empty result.
		try
		{
			return new ExecutionTimer(_timingLogger, nameof(GetActiveAlarms)).Using(logger =>
			{
				var response = new GetCurrentAlarmsQuery(applicationFile).Get(viewName);

				// An empty response returns the shared empty array without running the projection.
				if (response.Count < 1)
					return Array.Empty<IQWAlarm>();

				// Alarm times are stored in UTC and converted to local time before formatting,
				// matching the local-time contract documented on QWAlarm. LogsheetRecordKey is
				// formatted as it is, without conversion. Optional values (record key,
				// acknowledged time, last value) become empty strings when null, so COM callers
				// always receive a string for these.
				return response.Select(alarm => new QWAlarm
				{
					AlarmTriggerId = alarm.AlarmTriggerId.ToString(),
					VariableNo = alarm.VariableNo,
					RuleName = alarm.RuleName,
					CreatedAt = alarm.CreatedAtUtc.ToLocalTime().ToNormalizedDateTimeString(),
					CreatedBy = alarm.CreatedBy,
					LogsheetRecordKey = alarm.LogsheetRecordKey?.ToNormalizedDateTimeString() ?? string.Empty,
					RequireAcknowledgement = alarm.RequireAcknowledgement,
					AcknowledgedBy = alarm.AcknowledgedBy,
					AcknowledgedAt = alarm.AcknowledgedAtUtc?.ToLocalTime().ToNormalizedDateTimeString() ?? string.Empty,
					LastValue = alarm.LastValue ?? string.Empty
				}).ToArray<IQWAlarm>();
			});
		}
		catch (Exception ex)
		{
			_logger.LogError(ex, "[{name}] Failed to get active alarms for application file '{applicationFile}' and view '{viewName}'", nameof(GetActiveAlarms), applicationFile, viewName);
			return Array.Empty<IQWAlarm>();
		}
	}

	[DispId(9)]
	public IQWVariableAlarmHistory[] GetVariableAlarmHistory(string applicationFile, string viewName, int variableNo)
	{
		try
		{
			return new ExecutionTimer(_timingLogger, nameof(GetVariableAlarmHistory)).Using(_ =>
			{
				// Passing null for both dates and the take count asks for the variable's history
				// with no date window and no limit on the number of records.
				var queryRequest = new GetVariableAlarmHistoryForVariableRequest(viewName, variableNo, null, null, null);
				var response = new GetVariableAlarmHistoryQuery(applicationFile).GetForVariable(queryRequest);

				if (response.Count < 1)
					return Array.Empty<IQWVariableAlarmHistory>();

				return response.Select(record => new QWVariableAlarmHistory(record)).ToArray<IQWVariableAlarmHistory>();
			});
		}
		catch (Exception ex)
		{
			_logger.LogError(ex, "[{name}] Failed to get variable alarm history for application file '{applicationFile}', view '{viewName}', variableNo '{variableNo}'", nameof(GetVariableAlarmHistory), applicationFile, viewName, variableNo);
			return Array.Empty<IQWVariableAlarmHistory>();
		}
	}

	[DispId(19)]
	public IQWVariableAlarmHistory[] GetVariableAlarmHistoryFiltered(string applicationFile, string viewName, int variableNo, int take, string before, string after)
	{
		try
		{
			// Both bounds are parsed before the query runs. A blank bound stays null and leaves
			// that side of the window open, while a non-blank bound that fails to parse logs the
			// parse error and returns an empty array without querying.
			DateTime? beforeDateTimeUtc = null;
			if (!string.IsNullOrWhiteSpace(before))
			{
				// The input is read as a normalized local date-time and converted to UTC, so
				// callers pass local times but the request carries UTC values.
				if (!before.TryParseLocalNormalizedDateTimeToUtc(out var parsedBeforeUtc, out var beforeParseError))
				{
					_logger.LogError("[{name}] before '{before}' is invalid: {parseError}.", nameof(GetVariableAlarmHistoryFiltered), before, beforeParseError);
					return Array.Empty<IQWVariableAlarmHistory>();
				}

				beforeDateTimeUtc = parsedBeforeUtc;
			}

			DateTime? afterDateTimeUtc = null;
			if (!string.IsNullOrWhiteSpace(after))
			{
				if (!after.TryParseLocalNormalizedDateTimeToUtc(out var parsedAfterUtc, out var afterParseError))
				{
					_logger.LogError("[{name}] after '{after}' is invalid: {parseError}.", nameof(GetVariableAlarmHistoryFiltered), after, afterParseError);
					return Array.Empty<IQWVariableAlarmHistory>();
				}

				afterDateTimeUtc = parsedAfterUtc;
			}

			// The request takes "after" before "before". A take of zero or less is sent as null
			// rather than as a count: take = 0 gives null, take = 25 gives 25.
			var queryRequest = new GetVariableAlarmHistoryForVariableRequest(viewName, variableNo, afterDateTimeUtc, beforeDateTimeUtc, take <= 0 ? null : take);

			// Only the query itself is timed. Parsing and request building happen before the timer
			// starts, and their exceptions still land in the catch below.
			return new ExecutionTimer(_timingLogger, nameof(GetVariableAlarmHistoryFiltered)).Using(_ =>
			{
				var response = new GetVariableAlarmHistoryQuery(applicationFile).GetForVariable(queryRequest);
				if (response.Count < 1)
					return Array.Empty<IQWVariableAlarmHistory>();

				return response.Select(record => new QWVariableAlarmHistory(record)).ToArray<IQWVariableAlarmHistory>();
			});
		}
		catch (Exception ex)
		{
			_logger.LogError(ex, "[{name}] Failed to get variable alarm history for application file '{applicationFile}', view '{viewName}', variableNo '{variableNo}', take '{take}', before '{before}', after '{after}'", nameof(GetVariableAlarmHistoryFiltered),
				applicationFile, viewName, variableNo, take, before, after);
			return Array.Empty<IQWVariableAlarmHistory>();
		}
	}

	[DispId(10)]
	public IQWVariableAlarmHistory[] GetLogRecordsAlarmHistory(string applicationFile, string viewName, string startLogRecordKey, string endLogRecordKey)
	{
		try
		{
			// This is the only history method that checks the application file itself; a blank
			// path is logged and returns an empty array before any query object is built.
			if (string.IsNullOrWhiteSpace(applicationFile))
			{
				_logger.LogError("[{name}] Application file is null or empty.", nameof(GetLogRecordsAlarmHistory));
				return Array.Empty<IQWVariableAlarmHistory>();
			}

			return new ExecutionTimer(_timingLogger, nameof(GetLogRecordsAlarmHistory)).Using(_ =>
			{
				var query = new GetVariableAlarmHistoryQuery(applicationFile);

				// Missing bounds default to the widest range. With both keys blank the request
				// spans DateTime.MinValue to DateTime.MaxValue. With only a start such as a
				// normalized key for a given morning, the end stays MaxValue. These keys are
				// parsed as they are, with no local-to-UTC conversion, unlike the filtered history
				// method.
				var startKey = DateTime.MinValue;
				// The out argument overwrites startKey only when the string is non-blank. A
				// non-blank key that fails to parse stops the call with an empty array instead of
				// falling back to MinValue.
				if (!string.IsNullOrWhiteSpace(startLogRecordKey) && !startLogRecordKey.TryParseNormalizedDateTime(out startKey))
				{
					_logger.LogError("[{name}] Start log record key '{startLogRecordKey}' could not be parsed.", nameof(GetLogRecordsAlarmHistory), startLogRecordKey);
					return Array.Empty<IQWVariableAlarmHistory>();
				}

				var endKey = DateTime.MaxValue;
				if (!string.IsNullOrWhiteSpace(endLogRecordKey) && !endLogRecordKey.TryParseNormalizedDateTime(out endKey))
				{
					_logger.LogError("[{name}] End log record key '{endLogRecordKey}' could not be parsed.", nameof(GetLogRecordsAlarmHistory), endLogRecordKey);
					return Array.Empty<IQWVariableAlarmHistory>();
				}

				var response = query.GetForLogsheetRecords(new GetVariableAlarmHistoryForLogsheetRecordsRequest(viewName, startKey, endKey));
				if (response.Count < 1)
					return Array.Empty<IQWVariableAlarmHistory>();

				return response.Select(record => new QWVariableAlarmHistory(record)).ToArray<IQWVariableAlarmHistory>();
			});
		}
		catch (Exception ex)
		{
			_logger.LogError(ex, "[{name}] Failed to get variable alarm history for application file '{applicationFile}', view '{viewName}', start '{start}', end '{end}'", nameof(GetLogRecordsAlarmHistory), applicationFile, viewName, startLogRecordKey, endLogRecordKey);
			return Array.Empty<IQWVariableAlarmHistory>();
		}
	}

	[DispId(7)]
	public int GetActiveAlarmsCount(string applicationFile, string viewName)
	{
		try
		{
			// The count comes straight from the query, so no alarm objects are built. Failures
			// report 0, which a caller cannot tell apart from "no active alarms".
			return new ExecutionTimer(_timingLogger, nameof(GetActiveAlarmsCount)).Using(_ =>
			{
				return new GetCurrentAlarmsQuery(applicationFile).GetCount(viewName);
			});
		}
		catch (Exception ex)
		{
			_logger.LogError(ex, "[{name}] Failed to get active alarms count for application file '{applicationFile}' and view '{viewName}'", nameof(GetActiveAlarmsCount), applicationFile, viewName);
			return 0;
		}
	}

	[DispId(8)]
	public int GetRequiredAcknowledgmentCount(string applicationFile, string viewName)
	{
		try
		{
			return new ExecutionTimer(_timingLogger, nameof(GetRequiredAcknowledgmentCount)).Using(_ =>
			{
				return new GetCurrentAlarmsQuery(applicationFile).GetRequiredAcknowledgmentCount(viewName);
			});
		}
		catch (Exception ex)
		{
			_logger.LogError(ex, "[{name}] Failed to get alarms with required acknowledgments count for application file '{applicationFile}' and view '{viewName}'", nameof(GetRequiredAcknowledgmentCount), applicationFile, viewName);
			return 0;
		}
	}

	[DispId(2)]
	public string StartCurrentAlarmsCalculation(string applicationFile, string targetViewName, bool calculateTargetViewOnly, string reason, string source)
	{
		try
		{
			return new ExecutionTimer(_timingLogger, nameof(StartCurrentAlarmsCalculation)).Using(_ =>
			{
				// The calculateTargetViewOnly flag chooses between the TargetViewOnly and Full
				// task modes. DoAlarmsCalculation uses a third mode, OtherViewsOnly.
				var options = new CalculateCurrentAlarmsTaskOptions
				{
					ApplicationFilePath = applicationFile,
					Reason = reason,
					Source = source,
					TargetViewName = targetViewName,
					CalculateMode = calculateTargetViewOnly ? CalculateCurrentAlarmsTaskModes.TargetViewOnly : CalculateCurrentAlarmsTaskModes.Full,
				};

				var result = CalculateCurrentAlarmsTask.Schedule(options);
				// An unsuccessful schedule is reported as an empty string, the same value the
				// catch block returns, and a successful one returns the task's message.
				return result.Success ? result.Message : string.Empty;
			});
		}
		catch (Exception ex)
		{
			_logger.LogError(ex, "[{name}] Failed to start current alarms calculation for application file '{applicationFile}'", nameof(StartCurrentAlarmsCalculation), applicationFile);
			return string.Empty;
		}
	}

	[DispId(3)]
	public bool IsAlarmsCalculationStarted(string applicationFile, string viewName)
	{
		try
		{
			return new ExecutionTimer(_timingLogger, nameof(IsAlarmsCalculationStarted)).Using(_ =>
			{
				// Checks one view of the application file, while IsAnyAlarmsCalculationStarted
				// below checks the file as a whole.
				return CalculateCurrentAlarmsTask.IsAlarmsCalculationStarted(applicationFile, viewName);
			});
		}
		catch (Exception ex)
		{
			_logger.LogError(ex, "[{name}] Failed to check if alarms calculation is started for application file '{applicationFile}'", nameof(IsAlarmsCalculationStarted), applicationFile);
			return false;
		}
	}

	[DispId(11)]
	public bool IsAnyAlarmsCalculationStarted(string applicationFile)
	{
		try
		{
			return new ExecutionTimer(_timingLogger, nameof(IsAnyAlarmsCalculationStarted)).Using(_ =>
			{
				return CalculateCurrentAlarmsTask.IsAnyAlarmsCalculationStarted(applicationFile);
			});
		}
		catch (Exception ex)
		{
			_logger.LogError(ex, "[{name}] Failed to check if alarms calculation is started for application file '{applicationFile}'", nameof(IsAnyAlarmsCalculationStarted), applicationFile);
			return false;
		}
	}

	[DispId(4)]
	public bool IsMessageInQueue(string messageId)
	{
		try
		{
			return new ExecutionTimer(_timingLogger, nameof(IsMessageInQueue)).Using(logger =>
			{
				// The queue is created with a null argument for each call; nothing is kept between
				// calls.
				var queue = new QWMessageQueue(null);
				// The parse result is discarded, so a null or non-numeric messageId is looked up
				// as id 0 instead of being rejected.
				_ = long.TryParse(messageId, out var messageIdValue);
				return queue.IsMessageInQueue(messageIdValue);
			});
		}
		catch (Exception ex)
		{
			_logger.LogError(ex, "[{name}] Failed to check if message with Id '{messageId}' is in queue", nameof(IsMessageInQueue), messageId);
			return false;
		}
	}

	/// <summary>
	/// Acknowledge an alarm
	/// </summary>
	/// <param name="applicationFile"></param>
	/// <param name="alarmTriggerId"></param>
	/// <param name="createdBy"></param>
	/// <param name="acknowledgeBy"></param>
	/// <param name="comment"></param>
	/// <returns>
	/// "OK" - Acknowledged.
	/// "Invalid trigger Id '[alarmTriggerId]'" - Alarm trigger id format is invalid. 
	/// Otherwise the failure message of the acknowledge command.
	/// </returns>
	public string Acknowledge2(string applicationFile, string alarmTriggerId, string createdBy, string acknowledgeBy, string comment)
	{
		try
		{
			return new ExecutionTimer(_timingLogger, nameof(Acknowledge2)).Using(_ =>
			{
				// The command is built before the trigger id is validated, but it runs only after
				// the id parses as a Guid. A malformed id returns the "Invalid trigger Id" text,
				// with the id echoed back.
				var cmd = new AcknowledgeAlarmCommand(applicationFile);

				if (!Guid.TryParse(alarmTriggerId, out var alarmTriggerGuid))
				{
					_logger.LogError("[{name}] Invalid alarm trigger Id '{alarmTriggerId}'", nameof(Acknowledge2), alarmTriggerId);
					return $"Invalid trigger Id '{alarmTriggerId}'";
				}

				var options = new AcknowledgeAlarmCommand.Options
				{
					AlarmTriggerId = alarmTriggerGuid,
					CreatedBy = createdBy,
					AcknowledgedBy = acknowledgeBy,
					Comment = comment
				};

				// A failed command returns its own message. Success returns the literal "OK",
				// which callers compare against to detect success.
				var result = cmd.Execute(options);
				if (!result.Success)
					return result.Message;

				return "OK";
			});
		}
		catch (Exception ex)
		{
			_logger.LogError(ex, "[{name}] Failed to acknowledge alarm with trigger Id '{alarmTriggerId}' for application file '{applicationFile}'", nameof(Acknowledge2), alarmTriggerId, applicationFile);
			// Unlike the query methods, exceptions here return the exception message rather than
			// an empty value, so the caller always receives either "OK" or some explanation.
			return ex.Message;
		}
	}

	[DispId(5)]
	public string Acknowledge(string applicationFile, string alarmTriggerId, string acknowledgeBy, string comment)
	{
		// Delegates to Acknowledge2, so it returns the same "OK", invalid-id and failure strings.
		return Acknowledge2(applicationFile, alarmTriggerId, acknowledgeBy, null, comment);
	}

	/// <summary>
	/// Add comment to an active alarm.
	/// </summary>
	/// <param name="alarmTriggerId"></param>
	/// <param name="commentedBy"></param>
	/// <param name="comment"></param>
	/// <returns>
	/// "OK" - Successfully commented.
	/// "Invalid trigger Id '[alarmTriggerId]'" - Alarm trigger id format is invalid. 
	/// Otherwise the failure message of the comment command.
	/// </returns>
	[DispId(6)]
	public string Comment(string applicationFile, string alarmTriggerId, string commentedBy, string comment)
	{
		try
		{
			return new ExecutionTimer(_timingLogger, nameof(Comment)).Using(_ =>
			{
				var cmd = new CommentOnAlarmCommand(applicationFile);

				// Follows the same validation order and return conventions as Acknowledge2: an
				// invalid Guid returns the echo message, a failed command returns its message, and
				// success returns "OK".
				if (!Guid.TryParse(alarmTriggerId, out var alarmTriggerGuid))
				{
					_logger.LogError("[{name}] Invalid alarm trigger Id '{alarmTriggerId}'", nameof(Comment), alarmTriggerId);
					return $"Invalid trigger Id '{alarmTriggerId}'";
				}

				var options = new CommentOnAlarmCommand.Options()
				{
					AlarmTriggerId = alarmTriggerGuid,
					CommentBy = commentedBy,
					Comment = comment,
				};

				var result = cmd.Execute(options);

				if (!result.Success)
					return result.Message;

				return "OK";
			});
		}
		catch (Exception ex)
		{
			_logger.LogError(ex, "[{name}] Failed to add comment to alarm with trigger Id '{alarmTriggerId}' for application file '{applicationFile}'", nameof(Comment), alarmTriggerId, applicationFile);
			return ex.Message;
		}
	}

	/// <summary>
	/// Make sure the message handler service is available.
	/// </summary>
	[DispId(12)]
	public void StartWorkerProcess()
	{
		// A zero timeout is passed and the boolean outcome is discarded, so callers get no
		// indication of whether the service became available.
		QWMessageHandlerServiceBootstrap.TryEnsureAvailable(TimeSpan.Zero);
	}

    [DispId(13)]
    public bool IsAlarmsEnabled()
    {
        // Options are created on each call, and there is no try/catch, so any failure while
        // reading them propagates to the COM caller instead of returning false.
        var globalOptions = GlobalOptions.Create();
        return globalOptions.EnableAlarms;
    }

    [DispId(14)]
    public string CalculateAlarms(object qwRepository, object qwSelect, string applicationFile, string targetViewName, string reason, string source)
    {
        try
        {
            // Passes no variable list, so DoAlarmsCalculation uses a specific record only when the
            // repository is not on its last record.
            return
                DoAlarmsCalculation(qwRepository, qwSelect, applicationFile, targetViewName, reason, source);
        }
        catch (Exception ex)
        {
            _logger.LogError(ex, "[{name}] Failed to start current alarms calculation for application file '{applicationFile}'", nameof(CalculateAlarms), applicationFile);
            // Failures become a readable sentence that includes the exception message rather than
            // an empty string, which differs from StartCurrentAlarmsCalculation.
            return $"Failed to start current alarms calculations. Message: {ex.Message}";
        }
    }

    [DispId(16)]
    public string CalculateAlarmsForVariables(object qwRepository, object qwSelect, string applicationFile,
        string targetViewName, object applicationVariables, string reason, string source)
    {
        try
        {
            // Normalization runs inside the try, so a variable that cannot be converted to an int
            // is reported through the failure message below.
            var normalizedVariables = NormalizeApplicationVariables(applicationVariables);
            return DoAlarmsCalculation(qwRepository, qwSelect, applicationFile, targetViewName, reason, source,
                normalizedVariables);
        }
        catch (Exception ex)
        {
            _logger.LogError(ex, "[{name}] Failed to start current alarms calculation for application file '{applicationFile}'", nameof(CalculateAlarmsForVariables), applicationFile);
            return $"Failed to start current alarms calculations. Message: {ex.Message}";
        }
    }

    /// <summary>
    /// Accepts the loosely typed variable list a COM caller may send. Null stays null, an int[] is
    /// returned as it is, and any other array is converted element by element with null elements
    /// skipped. For example, an object array of 3, "7" and null becomes [3, 7]. An empty array
    /// becomes an empty int[], not null. Any other single value becomes a one-element array, so 12
    /// becomes [12].
    /// </summary>
    private static int[] NormalizeApplicationVariables(object applicationVariables)
    {
        if (applicationVariables == null)
            return null;

        if (applicationVariables is int[] intArray)
            return intArray;

        if (applicationVariables is Array array)
        {
            var values = new System.Collections.Generic.List<int>(array.Length);
            foreach (var item in array)
            {
                if (item == null)
                    continue;

                // Convert.ToInt32 accepts numeric strings and other convertible types under the
                // invariant culture, rounds fractional values, and throws for text that is not a
                // number.
                values.Add(Convert.ToInt32(item, CultureInfo.InvariantCulture));
            }

            return values.ToArray();
        }

        return new[] { Convert.ToInt32(applicationVariables, CultureInfo.InvariantCulture) };
    }

    /// <summary>
    /// Truth table: an empty repository always gives false. With variables, including an empty
    /// variable array, any non-empty repository gives true. Without variables, the result is true
    /// only when the repository is away from its last record. A false result leaves the record key
    /// null.
    /// </summary>
    private bool ShouldCalculateForSpecificRecord(QWRepositoryWrapper repository, int[] applicationVariables)
    {
        // Variables-triggered calculations always use the currently selected record; otherwise
        // a specific record is only used when the repository is not on its last record.
        return !repository.IsEmpty && (applicationVariables != null || !repository.IsOnLastRecord);
    }

    /// <summary>
    /// Runs the target view's calculation synchronously, then schedules the remaining views as a
    /// task that reuses the same run id, record key and variable list. The step order matters: the
    /// run id comes from the first command's message, so the task can only be scheduled after that
    /// command succeeds.
    /// </summary>
    private string DoAlarmsCalculation(object qwRepository, object qwSelect, string applicationFile, string targetViewName, string reason, string source, int[] applicationVariables = null)
    {
        return new ExecutionTimer(_timingLogger, nameof(DoAlarmsCalculation)).Using(_ =>
        {
            // Wraps the QW legacy COM objects in a strongly-typed wrapper used by the alarms command.
            using var repository = new QWRepositoryWrapper(qwRepository, qwSelect);
            // Null means no specific record; it stays null unless ShouldCalculateForSpecificRecord
            // selects the current record.
            DateTime? logSheetRecordKey = null;

            if (ShouldCalculateForSpecificRecord(repository, applicationVariables))
            {
                // The key is the date-time of the record at the repository's current position; if
                // it cannot be read, the whole calculation stops with a fixed error text before
                // any command runs.
                var hasKey = repository.TryGetRecordDateTimeAtPosition(repository.CurrentRecordPosition, out var recordDateTime);
                if (!hasKey)
                {
                    _logger.LogError("[{name}], Failed to get log sheet record key for current position '{currentPosition}' in application file '{applicationFile}'.", nameof(DoAlarmsCalculation), repository.CurrentRecordPosition, applicationFile);
                    return "Failed to get log sheet record key for current position.";
                }

                logSheetRecordKey = recordDateTime;
            }

            // The target view is both the calculation view and the target view here. The wrapped
            // repository is handed to the command as its source, and it is disposed when this
            // lambda ends, after scheduling.
            var result = new CalculateAlarmsForViewCommand(applicationFile).Execute(new CalculateAlarmsForViewCommand.Options()
            {
                CalculationViewName = targetViewName,
                Reason = reason,
                Source = source,
                TargetViewName = targetViewName,
                LogSheetRecordKey = logSheetRecordKey,
                SourceRepository = repository,
                TargetViewVariables = applicationVariables,
            });

            if (!result.Success)
            {
                _logger.LogError("[{name}], Failed to calculate alarms for target view '{targetViewName}' in application file '{applicationFile}'. Message: {message}", nameof(DoAlarmsCalculation), targetViewName, applicationFile, result.Message);
                return result.Message;
            }

            // On success the command's message must be a Guid run id. Any other text stops the
            // method before scheduling, so the other views are not calculated.
            if (!Guid.TryParse(result.Message, out var runId))
            {
                _logger.LogError("[{name}], Failed to get calculation run Id for new alarms in application file '{applicationFile}'. Id: {message}", nameof(DoAlarmsCalculation), applicationFile, result.Message);
                return "Failed to get calculation run Id for new alarms.";
            }

            // The scheduled task covers only the other views, since the target view was calculated
            // just above, and it is tied to this run through CalculationRunId.
            var scheduledResult = CalculateCurrentAlarmsTask.Schedule(new CalculateCurrentAlarmsTaskOptions()
            {
                ApplicationFilePath = applicationFile,
                Reason = reason,
                Source = source,
                TargetViewName = targetViewName,
                LogSheetRecordKey = logSheetRecordKey,
                CalculateMode = CalculateCurrentAlarmsTaskModes.OtherViewsOnly,
                CalculationRunId = runId,
                TargetViewVariables = applicationVariables,
            });

            // As with StartCurrentAlarmsCalculation, a failed schedule returns an empty string,
            // while a success returns the task's message.
            return scheduledResult.Success ? scheduledResult.Message : string.Empty;
        });
    }

    [DispId(17)]
    public bool HasUnacknowledgedAlarms(string applicationFile, string viewName, int variableNo)
    {
        try
        {
            return new ExecutionTimer(_timingLogger, nameof(HasUnacknowledgedAlarms)).Using(_ =>
            {
				var alarmsQuery = new GetCurrentAlarmsQuery(applicationFile);
                // Answers for a single variable in a view across all current alarms. The
                // record-specific variant below also narrows by log sheet record.
                return alarmsQuery.HasAnyUnacknowledgedAlarms(viewName, variableNo);
            });
        }
        catch (Exception ex)
        {
            _logger.LogError(ex, "[{name}] Failed to determine whether there are any unacknowledged alarms for '{applicationFile}', view '{viewName}', variableNo '{variableNo}'", nameof(HasUnacknowledgedAlarms), applicationFile, viewName, variableNo);
            return false;
        }
    }

    [DispId(18)]
    public bool HasUnacknowledgedAlarmsForRecord(string applicationFile, string viewName, string recordKey, int variableNo)
    {
        try
        {
			// The record key is parsed before the timer starts. An unparsable key is logged and
			// reported as false, which is the same value as "no unacknowledged alarms".
			if (!recordKey.TryParseNormalizedDateTime(out DateTime recordKeyValue))
			{
				_logger.LogError("[{name}] Record key '{recordKey}' could not be parsed.", nameof(HasUnacknowledgedAlarmsForRecord), recordKey);
				return false;
			}

			return new ExecutionTimer(_timingLogger, nameof(HasUnacknowledgedAlarmsForRecord)).Using(_ =>
            {
                var alarmsQuery = new GetCurrentAlarmsQuery(applicationFile);
                // The parsed key is passed as it is, with no local-to-UTC conversion, matching how
                // GetLogRecordsAlarmHistory treats record keys.
                return alarmsQuery.HasUnacknowledgedAlarmsForRecord(viewName, variableNo, recordKeyValue);
            });
        }
        catch (Exception ex)
        {
            _logger.LogError(ex, "[{name}] Failed to determine whether there are any unacknowledged alarms for '{applicationFile}', view '{viewName}', variableNo '{variableNo}'", nameof(HasUnacknowledgedAlarms), applicationFile, viewName, variableNo);
            return false;
        }
    }
}
