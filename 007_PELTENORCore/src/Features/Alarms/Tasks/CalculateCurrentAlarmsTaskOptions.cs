/*
 * Describes one queued alarm calculation; it is serialized to JSON as the payload of an
 * "alarms.calculate.current" message.
 */
using System;
using System.Collections.Generic;
using PELTENOR.Core.Infrastructure.Messaging;
using PELTENOR.Shared;

namespace PELTENOR.Core.Features.Alarms.Tasks
{
  public sealed class CalculateCurrentAlarmsTaskOptions : QWMessageTaskOptionsBase
  {
    public override string Topic => "alarms.calculate.current";

    public string ApplicationFilePath { get; set; }

    public string Reason { get; set; } = null;

    public string? TargetViewName { get; set; } = null;

    public IReadOnlyList<int>? TargetViewVariables { get; set; }

    public DateTime? LogSheetRecordKey { get; set; }

    public Guid CalculationRunId { get; set; } = Uuid.NewUuidV7();

    public string Source { get; set; } = null;

    public CalculateCurrentAlarmsTaskModes CalculateMode { get; set; }

    /// <summary>
    /// Set true once the target view is processed; the pending-calculation check only matches
    /// messages where this is still False.
    /// </summary>
    public bool TargetViewDoneCalculating { get; set; } = false;
  }
}
