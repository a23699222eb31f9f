/*
 * Checks purge options and publishes them as a LogSheetEntryPurgeEvent through a
 * DomainEventDispatcher instead of touching storage here. The application file path is fixed per
 * instance by the constructor, while each Execute call supplies the log-sheet key and the
 * requesting user, computer and source. The whole call runs inside the lambda given to
 * ExecutionTimer.Using, and the dispatcher's OperationResult is what the caller gets back.
 */
using PELTENOR.Core.Data;
using PELTENOR.Core.Infrastructure;
using PELTENOR.Core.Infrastructure.Domain;
using PELTENOR.Data;
using PELTENOR.Logging;
using PELTENOR.Shared;

using System;
using System.Threading;



namespace PELTENOR.Core.Features.Applications.Commands
{
    public sealed class LogSheetEntryPurgeCommand
    {
        private static readonly QWLogger _timingLogger = new QWLogger(typeof(LogSheetEntryPurgeCommand));
        private static readonly QWLogger _logger = new QWLogger(typeof(LogSheetEntryPurgeCommand));

        private readonly String _qwApplicationFilePath;

        public LogSheetEntryPurgeCommand(string qwApplicationFilePath)
        {
            _qwApplicationFilePath = qwApplicationFilePath;
        }

        /// <summary>
        /// Rejects only a null options object; a default key or null user, computer or source names
        /// pass through unchanged into the event.
        /// </summary>
        private OperationResult Validate( Options options )
        {
            if(options == null)
            {
                _logger.LogError("[{name}] options is null", new object[] { nameof(LogSheetEntryPurgeCommand) });

                return OperationResult.InvalidParameters("Options cannot be null.");
            }

            return OperationResult.Ok();
        }
       
        public OperationResult Execute( LogSheetEntryPurgeCommand.Options options  )
        {
            
            return new ExecutionTimer(_timingLogger, nameof(Execute)).Using((logger) =>
            {
                OperationResult validation = Validate(options);
                // Returning from inside the lambda on a failed check means no event is built or
                // dispatched.
                if (!validation.Success)
                {
                    return validation;
                }

                // A fresh dispatcher is made for each call, and dispatch gets
                // CancellationToken.None, so the operation cannot be cancelled from this command.
                var dispatcher = new DomainEventDispatcher();
                

                return dispatcher.Dispatch( 
                    new LogSheetEntryPurgeEvent( _qwApplicationFilePath, options.LogSheetKey, options.ComputerName, options.UserName, options.Source ),
                    CancellationToken.None );
            });
        }

        public sealed class Options
        {
            public DateTime LogSheetKey { get; set; }            

            public String Source { get; set; }

            public String ComputerName { get; set; }

            public String UserName { get; set; }
        }
        
    }
}
