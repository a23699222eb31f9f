/*
 * Names the failure reasons an alarm calculation can report; the enum holds only names.
 */
using Dapper;
using PELTENOR.Data;
using PELTENOR.Logging;
using PELTENOR.Shared;

namespace PELTENOR.Core.Features.Alarms.Commands
{
    public enum CalculateAlarmErrorCodes
    {
        ViewDoesNotExist,
        ViewHasPromptFiltersOrIsSummarized,
        CalculationFailed,
        LogSheetRecordKeyNotFound
    }
}
