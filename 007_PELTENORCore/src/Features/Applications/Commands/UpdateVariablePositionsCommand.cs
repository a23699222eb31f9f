using Microsoft.EntityFrameworkCore.Storage;

using PELTENOR.Core.Data;
using PELTENOR.Data;
using PELTENOR.Data.ApplicationModels;
using PELTENOR.Logging;
using PELTENOR.Shared;

using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;



namespace PELTENOR.Core.Features.Applications.Commands;

/*
  This command updates the positions of existing variables in the application file.
  It takes a list of position changes, where each change specifies the current position (from)
  and the new position (to) for a variable. Changes whose From position does not exist in the database
  are skipped; the VariableNo fields of the others are updated accordingly.
*/
public sealed class UpdateVariablePositionsCommand
{ 
    private static readonly QWLogger _timingLogger = new QWLogger(typeof(UpdateVariablePositionsCommand));
    private static readonly QWLogger _logger = new QWLogger(typeof(UpdateVariablePositionsCommand));

    private string? _connectionString;
    private readonly String _qwApplicationFilePath;
    /// <summary>
    /// Built lazily on first use and cached; a blank cached value is rebuilt on the next read.
    /// </summary>
    private string ConnectionString
    {
        get
        {
            if (string.IsNullOrWhiteSpace(_connectionString))
            {
                _connectionString = QWApplicationDbContext.BuildConnectionString(_qwApplicationFilePath);
            }

            return _connectionString!;
        }
    }

    public UpdateVariablePositionsCommand( string qwApplicationFilePath)
    {
        _qwApplicationFilePath = qwApplicationFilePath;
    }

   

    /// <summary>
    /// Reduces the requested changes to the ones that actually move a variable, one per From
    /// position.
    /// </summary>
    private List<VariablePositionChange> GetPositionChangesToApply(List<VariablePositionChange> positionChanges)
    {
        // Null or empty input yields an empty list, which Execute reports as nothing to do.
        if(positionChanges == null || positionChanges.Count < 1)
        {
            return new List<VariablePositionChange>();
        }

        var dict = new Dictionary<int, VariablePositionChange>();

        foreach (var change in positionChanges)
        {
            // we don''t need to include variable differences that match
            //  These are no-ops.
            if (change.From != change.To)
            {
                // Keyed by From, so when the same From appears twice the later change wins.
                // Example: (3→5) then (3→7) leaves only 3→7.
                dict[change.From] = change;
            }
        }

        // Dictionary order is not guaranteed, but both passes in Execute only look changes up by
        // From, so order does not matter.
        return dict.Values.ToList();
    }

    private OperationResult Validate(Options options)
    {
        if (options == null)
        {
            _logger.LogError("[{name}] Options are null. Aborting variable position update.", new object[] { nameof(Execute) });

            return OperationResult.InvalidParameters("Options are null.");
        }

        // The file must exist before a connection is built, otherwise opening the context would
        // fail later.
        if (!File.Exists(_qwApplicationFilePath))
        {
            _logger.LogWarning("[{name}] Application file '{application}' does not exist. Aborting variable position update.", new object[] { nameof(Execute), _qwApplicationFilePath });

            return OperationResult.FileDoesNotExist(_qwApplicationFilePath);
        }

        return OperationResult.Ok();
    }

    public OperationResult Execute( Options options)
    {            
        return new ExecutionTimer(_timingLogger, nameof(Execute)).Using((logger) =>
        {
            OperationResult validation = Validate(options);
            if (!validation.Success)
            {
                return validation;
            }

            // Empty after deduplication also covers requests where every change had From equal to
            // To.
            var swaps = GetPositionChangesToApply(options.PositionChanges);
            if (swaps.Count < 1)
            {
                _logger.LogWarning("[{name}] No variable position changes specified. Nothing to do.", new object[] { nameof(Execute) });

                return OperationResult.NothingToDo("No variable position changes specified");
            }


            // Both saves share one transaction, so a failure in either leaves every variable at
            // its original number.
            using (var context = QWDbContextFactory.CreateApplication(ConnectionString, false, true))
            {
                using (IDbContextTransaction trans = context.Database.BeginTransaction())
                {
                    // This is more efficient than doing an ANY query.

                    List<ApplicationVariable> all = context.ApplicationVariables.ToList();
                    // An empty table returns inside the transaction without committing; nothing
                    // was changed, so disposal rolls back harmlessly.
                    if ( all == null || all.Count < 1)
                    {
                        _logger.LogWarning("[{name}] No application variables found in database. Nothing to do.", new object[] { nameof(Execute) });

                        return OperationResult.NothingToDo("No application variables found in database");
                    }

                    // ToDictionary throws on duplicate VariableNo values, so the numbers must
                    // already be unique in the file.
                    Dictionary<int, ApplicationVariable> applicationMap = all.ToDictionary(v => v.VariableNo, v => v);

                    // Parking numbers start above every existing number so no parked variable
                    // collides with a current one. Example: max 42 gives 100042, 100043, and so
                    // on.
                    int tempBase = all.Max(v => v.VariableNo) + 100000;  
                    
                    // Incremented per moved variable so each parked number is distinct.
                    int tempCounter = 0;

                    // this holds our variables in the temp position, so we'll 'cache' it to avoid additional commits
                    Dictionary<int, ApplicationVariable> tempApplicationVariables = new Dictionary<int, ApplicationVariable>();

                    // We can't move them straight away due to foreign keys constraints. Extra data integrity check that's enforced by the actual data model.
                    foreach ( VariablePositionChange change in swaps)
                    {
                        // Changes whose From number is not in the file are skipped silently.
                        if ( applicationMap.TryGetValue(change.From, out var appVar))
                        {
                            _logger.LogInfo("[{name}] Temp move variable ID {id} from {from} to {to}", new object[] { nameof(Execute), appVar.Id, change.From, change.To });

                            // The first pass only parks variables; assigning final numbers
                            // directly could collide when two variables swap, e.g. 1→2 and 2→1.
                            appVar.VariableNo = tempBase + tempCounter++;

                            tempApplicationVariables[change.From] = appVar;
                        }
                    }

                    // This save frees every From number before any To number is taken.
                    context.SaveChanges();

                    foreach ( VariablePositionChange change in swaps)
                    {
                        // Only variables parked in the first pass are moved; skipped changes stay
                        // skipped.
                        if ( tempApplicationVariables.TryGetValue( change.From, out ApplicationVariable? temp) )
                        {
                            _logger.LogInfo("[{name}] Final move variable ID {id} from {temp} to {to}", new object[] { nameof(Execute), temp.Id, temp.VariableNo, change.To });

                            // save the avoid another trip to the database
                            temp.VariableNo = change.To;
                        }
                    }

                    // A To number still held by a variable that was not moved will collide here,
                    // and the transaction then rolls back.
                    context.SaveChanges();

                    trans.Commit();
                }
            }

            return OperationResult.Ok();
        });
    }

    public sealed class Options
    {
        /// <summary>
        /// Null is allowed and treated as no changes.
        /// </summary>
        public List<VariablePositionChange> PositionChanges { get; set; } = null!;
    }
}
