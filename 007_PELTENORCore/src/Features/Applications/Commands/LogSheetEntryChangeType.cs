/*
 * Kinds of change a log sheet entry event can report.
 */
using PELTENOR.Core.Infrastructure.Domain;
using PELTENOR.Shared;

namespace PELTENOR.Core.Features.Applications.Commands
{
    public enum LogSheetEntryChangeType
    {
        Created,
        Updated,
        Deleted
    }
}
