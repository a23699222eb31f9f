/*
 * First migration for the audit-log database. Up creates four log tables and a Settings table, and
 * Down drops all five. Each log table has a long key that SQLite assigns on insert, plus an
 * OccurredAtUtc and a CreatedAtUtc column. Most text columns use NOCASE collation.
 * DocumentAuditLogs and Settings declare none, so their text compares case-sensitively under
 * SQLite's default BINARY collation. No foreign keys or secondary indexes are created.
 */
using Microsoft.EntityFrameworkCore.Infrastructure;
using Microsoft.EntityFrameworkCore.Migrations;
using System;

namespace PELTENOR.Data.Migrations.AuditLogs
{
    /// <summary>
    /// Creates the audit-log database (QWDATA.LOGS.QWSDB or &lt;app&gt;.LOGS.QWSDB): settings and the four audit logs.
    /// </summary>
    [DbContext(typeof(QWAuditLogsDbContext))]
    [Migration("20250601000000_Initial")]
    public class Initial : Migration
    {
        protected override void Up(MigrationBuilder migrationBuilder)
        {
            // The Sqlite:Autoincrement annotation adds AUTOINCREMENT to the INTEGER key, so SQLite
            // never reuses an id, even after rows are deleted.
            migrationBuilder.CreateTable(
                name: "AuthenticationAuditLogs",
                columns: table => new
                {
                    Id = table.Column<long>(nullable: false)
                        .Annotation("Sqlite:Autoincrement", true),
                    OccurredAtUtc = table.Column<DateTime>(nullable: false),
                    AuthenticationType = table.Column<string>(type: "TEXT COLLATE NOCASE", nullable: false),
                    IsSuccessful = table.Column<bool>(nullable: false),
                    TargetUserName = table.Column<string>(type: "TEXT COLLATE NOCASE", nullable: false),
                    TargetUserId = table.Column<int>(nullable: true),
                    FailureReason = table.Column<string>(type: "TEXT COLLATE NOCASE", nullable: true),
                    MachineName = table.Column<string>(type: "TEXT COLLATE NOCASE", nullable: false),
                    Source = table.Column<string>(type: "TEXT COLLATE NOCASE", nullable: false),
                    Application = table.Column<string>(type: "TEXT COLLATE NOCASE", nullable: true),
                    ApplicationPath = table.Column<string>(type: "TEXT COLLATE NOCASE", nullable: true),
                    ViewName = table.Column<string>(type: "TEXT COLLATE NOCASE", nullable: true),
                    CreatedAtUtc = table.Column<DateTime>(nullable: false)
                },
                constraints: table =>
                {
                    // This migration creates no index on any audit table besides its primary key.
                    table.PrimaryKey("PK_AuthenticationAuditLogs", x => x.Id);
                });

            // Unlike the other logs, this table's strings declare no type or collation. ChangeId
            // and DocumentId are required Guids, while ApplicationPath and MachineName may be
            // null.
            migrationBuilder.CreateTable(
                name: "DocumentAuditLogs",
                columns: table => new
                {
                    Id = table.Column<long>(nullable: false)
                        .Annotation("Sqlite:Autoincrement", true),
                    OccurredAtUtc = table.Column<DateTime>(nullable: false),
                    ChangeId = table.Column<Guid>(nullable: false),
                    ChangeType = table.Column<string>(nullable: false),
                    ActorUserName = table.Column<string>(nullable: false),
                    Source = table.Column<string>(nullable: false),
                    Application = table.Column<string>(nullable: false),
                    SourceDocumentName = table.Column<string>(nullable: false),
                    DocumentEntity = table.Column<string>(nullable: false),
                    DocumentId = table.Column<Guid>(nullable: false),
                    ApplicationPath = table.Column<string>(nullable: true),
                    MachineName = table.Column<string>(nullable: true),
                    CreatedAtUtc = table.Column<DateTime>(nullable: false)
                },
                constraints: table =>
                {
                    table.PrimaryKey("PK_DocumentAuditLogs", x => x.Id);
                });

            // RunId is nullable while DocumentId is required; the source template, output path and
            // output file hash are all optional.
            migrationBuilder.CreateTable(
                name: "DocumentRunAuditLogs",
                columns: table => new
                {
                    Id = table.Column<long>(nullable: false)
                        .Annotation("Sqlite:Autoincrement", true),
                    RunId = table.Column<Guid>(nullable: true),
                    OccurredAtUtc = table.Column<DateTime>(nullable: false),
                    ActorUserName = table.Column<string>(type: "TEXT COLLATE NOCASE", nullable: false),
                    Source = table.Column<string>(type: "TEXT COLLATE NOCASE", nullable: false),
                    Application = table.Column<string>(type: "TEXT COLLATE NOCASE", nullable: false),
                    DocumentId = table.Column<Guid>(nullable: false),
                    ApplicationPath = table.Column<string>(type: "TEXT COLLATE NOCASE", nullable: true),
                    MachineName = table.Column<string>(type: "TEXT COLLATE NOCASE", nullable: true),
                    SourceDocumentName = table.Column<string>(type: "TEXT COLLATE NOCASE", nullable: true),
                    SourceTemplatePath = table.Column<string>(type: "TEXT COLLATE NOCASE", nullable: true),
                    OutputDocumentPath = table.Column<string>(type: "TEXT COLLATE NOCASE", nullable: true),
                    ViewName = table.Column<string>(type: "TEXT COLLATE NOCASE", nullable: true),
                    OutputDocumentFileHash = table.Column<string>(type: "TEXT COLLATE NOCASE", nullable: true),
                    CreatedAtUtc = table.Column<DateTime>(nullable: false)
                },
                constraints: table =>
                {
                    table.PrimaryKey("PK_DocumentRunAuditLogs", x => x.Id);
                });

            // Name is the primary key, so each setting appears once, and it has no NOCASE, so
            // names that differ only in case are separate rows; Value may be null.
            migrationBuilder.CreateTable(
                name: "Settings",
                columns: table => new
                {
                    Name = table.Column<string>(nullable: false),
                    Value = table.Column<string>(nullable: true)
                },
                constraints: table =>
                {
                    table.PrimaryKey("PK_Settings", x => x.Name);
                });

            // Each row records one field's change, with FieldName required and OldValue and
            // NewValue either of which may be null; TargetUserId is optional next to the required
            // TargetUserName.
            migrationBuilder.CreateTable(
                name: "UserAuditLogs",
                columns: table => new
                {
                    Id = table.Column<long>(nullable: false)
                        .Annotation("Sqlite:Autoincrement", true),
                    OccurredAtUtc = table.Column<DateTime>(nullable: false),
                    ChangeId = table.Column<Guid>(nullable: false),
                    ChangeType = table.Column<string>(type: "TEXT COLLATE NOCASE", nullable: false),
                    TargetUserName = table.Column<string>(type: "TEXT COLLATE NOCASE", nullable: false),
                    TargetUserId = table.Column<int>(nullable: true),
                    ActorUserName = table.Column<string>(type: "TEXT COLLATE NOCASE", nullable: false),
                    FieldName = table.Column<string>(type: "TEXT COLLATE NOCASE", nullable: false),
                    OldValue = table.Column<string>(type: "TEXT COLLATE NOCASE", nullable: true),
                    NewValue = table.Column<string>(type: "TEXT COLLATE NOCASE", nullable: true),
                    MachineName = table.Column<string>(type: "TEXT COLLATE NOCASE", nullable: false),
                    Source = table.Column<string>(type: "TEXT COLLATE NOCASE", nullable: false),
                    CreatedAtUtc = table.Column<DateTime>(nullable: false)
                },
                constraints: table =>
                {
                    table.PrimaryKey("PK_UserAuditLogs", x => x.Id);
                });
        }

        /// <summary>
        /// No foreign keys link these tables, so the order of the drops does not matter.
        /// </summary>
        protected override void Down(MigrationBuilder migrationBuilder)
        {
            migrationBuilder.DropTable(
                name: "AuthenticationAuditLogs");

            migrationBuilder.DropTable(
                name: "DocumentAuditLogs");

            migrationBuilder.DropTable(
                name: "DocumentRunAuditLogs");

            migrationBuilder.DropTable(
                name: "Settings");

            migrationBuilder.DropTable(
                name: "UserAuditLogs");
        }
    }
}
