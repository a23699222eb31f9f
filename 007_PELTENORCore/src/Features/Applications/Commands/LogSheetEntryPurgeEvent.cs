/*
 * Carries a log-sheet purge request as a domain event: the application file path, the log-sheet
 * key, and the requesting user, computer and source. It is stamped with the UTC time it was
 * created.
 */
using PELTENOR.Core.Infrastructure.Domain;
using System;


namespace PELTENOR.Core.Features.Applications.Commands;

public sealed class LogSheetEntryPurgeEvent : IDomainEvent
{
    public DateTimeOffset PublishedAtUtc { get; }

    public DateTime LogSheetKey { get; set; }

    public string ApplicationFilePath { get; }

    public String Source { get; set; }

    public String ComputerName { get; set; }

    public String UserName { get; set; }

    public LogSheetEntryPurgeEvent( string applicationFilePath, DateTime logSheetKey, string computerName, String userName, String source )
    {
        PublishedAtUtc = DateTimeOffset.UtcNow;
        ApplicationFilePath = applicationFilePath;
        Source = source;
        ComputerName = computerName;
        UserName = userName;
        LogSheetKey = logSheetKey;
    }
}
