/*
 * Immutable request naming a view and a start and end record key, all fixed at construction.
 */
using System;

namespace PELTENOR.Core.Features.Alarms.Queries;

public sealed class GetVariableAlarmHistoryForLogsheetRecordsRequest
{
    /// <summary>
    /// Arguments are stored as given; the constructor accepts a null view name or a start after the
    /// end.
    /// </summary>
    public GetVariableAlarmHistoryForLogsheetRecordsRequest(string viewName, DateTime startRecordKey, DateTime endRecordKey)
    {
        ViewName = viewName;
        StartRecordKey = startRecordKey;
        EndRecordKey = endRecordKey;
    }

    public string ViewName { get; }

    public DateTime StartRecordKey { get; }

    public DateTime EndRecordKey { get; }
}
