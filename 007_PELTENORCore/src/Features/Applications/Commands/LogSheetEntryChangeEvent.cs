/*
 * Records one change to a log-sheet entry as a domain event: the application file, the entry key,
 * the kind of change, who made it from which computer and source, and the change-details text.
 * PublishedAtUtc is fixed to the UTC time of construction and has no setter; every other field
 * stays settable after creation.
 */
using PELTENOR.Core.Infrastructure.Domain;
using System;


namespace PELTENOR.Core.Features.Applications.Commands;

public sealed class LogSheetEntryChangeEvent : IDomainEvent
{
    public DateTimeOffset PublishedAtUtc { get; }

    public string ApplicationFilePath { get; set; }
  
    public DateTime LogSheetKey { get; set; }

    public LogSheetEntryChangeType ChangeType { get; set; }

    public string User { get; set; }

    public string Computer { get; set; }

    public string Source { get; set; }

    public string ChangeDetailsCSV { get; set; }   

    public LogSheetEntryChangeEvent( string qwApplicationFilePath, DateTime logSheetKey, LogSheetEntryChangeType changeType, string user, string computer, string source, string changeDetailsCSV )
    {
        PublishedAtUtc = DateTimeOffset.UtcNow;

        ApplicationFilePath = qwApplicationFilePath;        
        LogSheetKey = logSheetKey;
        ChangeType = changeType;
        User = user;
        Computer = computer;
        Source = source;
        ChangeDetailsCSV = changeDetailsCSV;
    }

}
