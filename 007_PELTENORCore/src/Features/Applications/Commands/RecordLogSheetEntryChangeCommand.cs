/*
 * Records a change to a log sheet entry by publishing a LogSheetEntryChangeEvent, with no database
 * work of its own. Execute runs inside an execution timer and rejects only null options. It then
 * copies the application file path and every option field, unchecked, into the event and returns
 * the dispatcher's result.
 */
using PELTENOR.Core.Infrastructure.Domain;
using PELTENOR.Logging;
using PELTENOR.Shared;
using System;
using System.Threading;

namespace PELTENOR.Core.Features.Applications.Commands;

public sealed class RecordLogSheetEntryChangeCommand
{
    private static readonly QWLogger _timingLogger = new QWLogger(typeof(RecordLogSheetEntryChangeCommand));
    private static readonly QWLogger _logger = new QWLogger(typeof(RecordLogSheetEntryChangeCommand));
    private readonly string _qwApplicationFilePath;

    public RecordLogSheetEntryChangeCommand(string qwApplicationFilePath)
    {
        _qwApplicationFilePath = qwApplicationFilePath;
    }

    /// <summary>
    /// Only null options fail; unlike the variable deletion command, the application file is not
    /// checked for existence here.
    /// </summary>
    private OperationResult Validate(Options options)
    {
        if(options == null)
        {
            _logger.LogError("[{name}] options is null", new object[] { nameof(RecordLogSheetEntryChangeCommand) });
            return OperationResult.InvalidParameters("Options cannot be null.");
        }
        return OperationResult.Ok("");
    }

    public OperationResult Execute(Options options)
    {
        return new ExecutionTimer(_timingLogger, nameof(Execute)).Using<OperationResult>(logger =>
        {
            OperationResult validOpResult;
            if(!(validOpResult = Validate(options)).Success)
            {
                return validOpResult;
            }

            DomainEventDispatcher dispatcher = new DomainEventDispatcher();
            return dispatcher.Dispatch(new LogSheetEntryChangeEvent(_qwApplicationFilePath, options.LogSheetKey, options.ChangeType, options.User, options.Computer, options.Source, options.ChangeDetailsCSV), CancellationToken.None);
        });
    }

    public sealed class Options
    {
        public DateTime LogSheetKey { get; set; }
        public LogSheetEntryChangeType ChangeType { get; set; }
        public string User { get; set; }
        public string Computer { get; set; }
        public string Source { get; set; }
        public string ChangeDetailsCSV { get; set; }
    }
}
