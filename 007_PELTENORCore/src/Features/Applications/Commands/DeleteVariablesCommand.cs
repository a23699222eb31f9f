/*
 * Soft-deletes application variables picked by their variable numbers, then announces the deletion
 * as a domain event. Execute validates the options and opens a database context on the application
 * file. It flags each matching row as deleted, moves it to a fresh negative variable number and
 * saves, all inside an execution timer. Only after the save does it dispatch a
 * VariablesDeletedEvent with the affected ids, and the dispatcher's result becomes the command's
 * result.
 */
using PELTENOR.Core.Data;
using PELTENOR.Core.Infrastructure.Domain;
using PELTENOR.Data;
using PELTENOR.Logging;
using PELTENOR.Shared;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Threading;

namespace PELTENOR.Core.Features.Applications.Commands;

public class DeleteVariablesCommand
{
    private static readonly QWLogger _timingLogger = new QWLogger(typeof(DeleteVariablesCommand));
    private static readonly QWLogger _logger = new QWLogger(typeof(DeleteVariablesCommand));
    private string _connectionString;
    private readonly string _qwApplicationFilePath;
    /// <summary>
    /// Built from the application file path on first read and cached after that; a null or
    /// whitespace value is rebuilt. Execute reads it only after Validate has confirmed the file
    /// exists.
    /// </summary>
    private string ConnectionString => string.IsNullOrWhiteSpace(_connectionString) ? (_connectionString = QWApplicationDbContext.BuildConnectionString(_qwApplicationFilePath)) : _connectionString;

    public DeleteVariablesCommand(string qwApplicationFilePath)
    {
        _qwApplicationFilePath = qwApplicationFilePath;
    }

    /// <summary>
    /// Checks run in order: null options, a null or empty number list (NothingToDo rather than an
    /// error), then a missing file. The first failure is returned and Execute passes it straight
    /// back.
    /// </summary>
    private OperationResult Validate(Options options)
    {
        if(options == null)
        {
            _logger.LogError("[{name}] Options cannot be null.", new object[] { nameof(Execute) });
            return OperationResult.InvalidParameters("Options cannot be null.");
        }
        if(options.VariableNosToDelete == null || options.VariableNosToDelete.Count < 1)
        {
            _logger.LogWarning("[{name}] No variable numbers specified for deletion.", new object[] { nameof(Execute) });
            return OperationResult.NothingToDo("No variable numbers specified for deletion.");
        }
        if(!File.Exists(_qwApplicationFilePath))
        {
            _logger.LogWarning("[{name}] Application file does not exist: {filePath}", new object[] { nameof(Execute), _qwApplicationFilePath });
            return OperationResult.FileDoesNotExist(_qwApplicationFilePath);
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

            List<PELTENOR.Data.ApplicationModels.ApplicationVariable> deletedVariables;
            using(var dbContext = Data.QWDbContextFactory.CreateApplication(ConnectionString))
            {
                // The cast to int? makes Min return null on an empty table instead of throwing,
                // which is how the empty case below is detected.
                int? minVariableNo = dbContext.ApplicationVariables.Min(av => (int?)av.VariableNo);

                if(minVariableNo == null)
                {
                    _logger.LogWarning("[{name}] No application variables found in database. Nothing to do.", new object[] { nameof(Execute) });
                    return OperationResult.NothingToDo("No application variables found in database.");
                }

                // Deleted rows are parked below every existing number so they cannot collide with
                // live or earlier deleted ones. Example: smallest 3 gives -1, so three deletions
                // get -1, -2, -3; smallest -4 gives -5, -6, -7; smallest 0 gives -1.
                int argCounter = minVariableNo > 0 ? -1 : minVariableNo.Value - 1;

                deletedVariables = dbContext.ApplicationVariables
                    .Where(v => options.VariableNosToDelete.Contains(v.VariableNo))
                    .ToList();

                if(deletedVariables == null || deletedVariables.Count < 1)
                {
                    _logger.LogWarning("[{name}] No matching application variables found in database for deletion. Nothing to do.", new object[] { nameof(Execute) });
                    return OperationResult.NothingToDo("No matching application variables found in database for deletion.");
                }

                foreach(var variable in deletedVariables)
                {
                    _logger.LogInfo("[{name}] Marking variable ID {id} at position {no} as deleted.", new object[] { nameof(Execute), variable.Id, variable.VariableNo });

                    variable.Deleted = true;
                    // Saved before VariableNo is overwritten, since afterwards the number no
                    // longer shows where the variable sat.
                    variable.DeletedFromVariableNo = variable.VariableNo;
                    variable.DeletedAtUtc = DateTime.UtcNow;

                    variable.VariableNo = argCounter--;
                }
                dbContext.SaveChanges();
            }

            DomainEventDispatcher dispatcher = new DomainEventDispatcher();
            // Ids were loaded by the query, so they are still readable after the context is
            // disposed.
            return dispatcher.Dispatch(new VariablesDeletedEvent(_qwApplicationFilePath, deletedVariables.Select(v => v.Id).ToArray(), options.Source), CancellationToken.None);
        });
    }

    public sealed class Options
    {
        public List<int> VariableNosToDelete { get; set; }
        public string Source { get; set; }
    }
}


/// <summary>
/// Immutable payload; PublishedAtUtc is stamped when the object is constructed, not when handlers
/// run.
/// </summary>
public sealed class VariablesDeletedEvent : IDomainEvent
{
    public VariablesDeletedEvent(
        string applicationFilePath,
        Guid[] variableIds,
        string source)
    {
        PublishedAtUtc = DateTimeOffset.UtcNow;

        VariableIds = variableIds;
        ApplicationFilePath = applicationFilePath;
        Source = source;
    }

    public DateTimeOffset PublishedAtUtc { get; }
    public Guid[] VariableIds { get; }
    public string ApplicationFilePath { get; }
    public string Source { get; }
}
