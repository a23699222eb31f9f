/*
 * Modes for an alarm calculation run: full, target view only, other views only.
 */
using Dapper;
using PELTENOR.Data;
using PELTENOR.Logging;
using PELTENOR.Shared;

namespace PELTENOR.Core.Features.Alarms.Tasks
{
    public enum CalculateCurrentAlarmsTaskModes
    {
        Full,
        TargetViewOnly,
        OtherViewsOnly
    }
}
