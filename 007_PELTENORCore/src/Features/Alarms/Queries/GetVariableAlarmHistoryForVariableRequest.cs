/*
 * Immutable request for one variable's alarm history within a view, with optional lower and upper
 * creation-time bounds and an optional result count.
 */
using System;

namespace PELTENOR.Core.Features.Alarms.Queries;

public sealed class GetVariableAlarmHistoryForVariableRequest
{
    /// <summary>
    /// The optional arguments default to null, so callers can pass only the view and variable;
    /// values are stored without validation.
    /// </summary>
    public GetVariableAlarmHistoryForVariableRequest(
        string viewName,
        int variableNo,
        DateTime? createdAfterUtc = null,
        DateTime? createdBeforeUtc = null,
        int? take = null)
    {
        ViewName = viewName;
        VariableNo = variableNo;
        CreatedAfterUtc = createdAfterUtc;
        CreatedBeforeUtc = createdBeforeUtc;
        Take = take;
    }

    public string ViewName { get; }

    public int VariableNo { get; }

    public DateTime? CreatedAfterUtc { get; }

    public DateTime? CreatedBeforeUtc { get; }

    public int? Take { get; }
}
