/*
 * Creates the document tables of a SQLite database through an EF Core migration: a Documents
 * table, two one-to-one detail tables keyed by the document's id, two history tables that outlive
 * their document, and a standalone Settings key-value table. Up creates the principal Documents
 * table before any table whose foreign key points at it. Down drops those dependents first and
 * Documents last, so each step only references tables that exist at that moment. Most text columns
 * are declared TEXT COLLATE NOCASE, so SQLite ignores ASCII letter case when comparing, sorting
 * and indexing them; the Settings columns are not.
 */
using Microsoft.EntityFrameworkCore.Infrastructure;
using Microsoft.EntityFrameworkCore.Migrations;
using System;

namespace PELTENOR.Data.Migrations
{
    /// <summary>
    /// First step of the application database: documents, their histories and the settings.
    /// </summary>
    [DbContext(typeof(QWApplicationDbContext))]
    [Migration("20250601000000_Documents")]
    public class Documents : Migration
    {
        protected override void Up(MigrationBuilder migrationBuilder)
        {
            // Documents is the principal of every foreign key created below, so it has to exist
            // first. DocumentId has no database default and in the model is generated on add. Name
            // is the only required text column, and with NOCASE a lookup for 'report' matches a
            // row named 'Report'.
            migrationBuilder.CreateTable(
                name: "Documents",
                columns: table => new
                {
                    DocumentId = table.Column<Guid>(nullable: false),
                    Name = table.Column<string>(type: "TEXT COLLATE NOCASE", nullable: false),
                    DocumentType = table.Column<int>(nullable: false),
                    ViewName = table.Column<string>(type: "TEXT COLLATE NOCASE", nullable: true),
                    Description = table.Column<string>(type: "TEXT COLLATE NOCASE", nullable: true),
                    DefaultOutputPath = table.Column<string>(type: "TEXT COLLATE NOCASE", nullable: true),
                    DefaultOutputType = table.Column<int>(nullable: false),
                    Orientation = table.Column<int>(nullable: false),
                    MacrosEnabled = table.Column<bool>(nullable: false),
                    DefaultFontJson = table.Column<string>(type: "TEXT COLLATE NOCASE", nullable: true)
                },
                constraints: table =>
                {
                    table.PrimaryKey("PK_Documents", x => x.DocumentId);
                });

            // Settings has no foreign keys and no collation type, so its Name key compares
            // case-sensitively: 'Theme' and 'theme' are two separate rows.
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

            migrationBuilder.CreateTable(
                name: "DocumentDefinitionDetails",
                columns: table => new
                {
                    DocumentId = table.Column<Guid>(nullable: false),
                    DocumentJson = table.Column<string>(type: "TEXT COLLATE NOCASE", nullable: false)
                },
                constraints: table =>
                {
                    // DocumentId is both primary key and foreign key, which makes this a
                    // one-to-one extension: a document has at most one definition row, and an
                    // insert fails unless the matching Documents row exists.
                    table.PrimaryKey("PK_DocumentDefinitionDetails", x => x.DocumentId);
                    // Cascade removes the definition row together with its document, so no
                    // orphaned detail survives a delete.
                    table.ForeignKey(
                        name: "FK_DocumentDefinitionDetails_Documents_DocumentId",
                        column: x => x.DocumentId,
                        principalTable: "Documents",
                        principalColumn: "DocumentId",
                        onDelete: ReferentialAction.Cascade);
                });

            migrationBuilder.CreateTable(
                name: "DocumentTemplateDetails",
                columns: table => new
                {
                    DocumentId = table.Column<Guid>(nullable: false),
                    TemplatePath = table.Column<string>(type: "TEXT COLLATE NOCASE", nullable: false)
                },
                constraints: table =>
                {
                    // Same shared-key pattern as the definition table: at most one template path
                    // per document.
                    table.PrimaryKey("PK_DocumentTemplateDetails", x => x.DocumentId);
                    // Cascade as for the definition row: deleting the document deletes its
                    // template path.
                    table.ForeignKey(
                        name: "FK_DocumentTemplateDetails_Documents_DocumentId",
                        column: x => x.DocumentId,
                        principalTable: "Documents",
                        principalColumn: "DocumentId",
                        onDelete: ReferentialAction.Cascade);
                });

            // DocumentId is nullable here, unlike in the detail tables, so a history row can exist
            // without a live document; SourceDocumentName is required and keeps the name on the
            // row itself.
            migrationBuilder.CreateTable(
                name: "DocumentHistories",
                columns: table => new
                {
                    Id = table.Column<Guid>(nullable: false),
                    DocumentId = table.Column<Guid>(nullable: true),
                    SourceDocumentName = table.Column<string>(type: "TEXT COLLATE NOCASE", nullable: false),
                    CreatedDateUtc = table.Column<DateTime>(nullable: false),
                    CreatedBy = table.Column<string>(type: "TEXT COLLATE NOCASE", nullable: false),
                    CreatedOnComputer = table.Column<string>(type: "TEXT COLLATE NOCASE", nullable: false),
                    Action = table.Column<string>(type: "TEXT COLLATE NOCASE", nullable: false)
                },
                constraints: table =>
                {
                    table.PrimaryKey("PK_DocumentHistories", x => x.Id);
                    // SetNull keeps the history rows when their document is deleted and only
                    // clears DocumentId; with Cascade the history would vanish with the document.
                    table.ForeignKey(
                        name: "FK_DocumentHistories_Documents_DocumentId",
                        column: x => x.DocumentId,
                        principalTable: "Documents",
                        principalColumn: "DocumentId",
                        onDelete: ReferentialAction.SetNull);
                });

            // Every text column here is nullable; only Id and RunDateUtc must be set on a run
            // record.
            migrationBuilder.CreateTable(
                name: "DocumentRunHistories",
                columns: table => new
                {
                    Id = table.Column<Guid>(nullable: false),
                    DocumentId = table.Column<Guid>(nullable: true),
                    SourceDocumentName = table.Column<string>(type: "TEXT COLLATE NOCASE", nullable: true),
                    SourceTemplatePath = table.Column<string>(type: "TEXT COLLATE NOCASE", nullable: true),
                    OutputDocumentPath = table.Column<string>(type: "TEXT COLLATE NOCASE", nullable: true),
                    User = table.Column<string>(type: "TEXT COLLATE NOCASE", nullable: true),
                    ComputerName = table.Column<string>(type: "TEXT COLLATE NOCASE", nullable: true),
                    RunDateUtc = table.Column<DateTime>(nullable: false)
                },
                constraints: table =>
                {
                    table.PrimaryKey("PK_DocumentRunHistories", x => x.Id);
                    // Same SetNull rule as DocumentHistories: runs of a deleted document stay,
                    // with DocumentId cleared.
                    table.ForeignKey(
                        name: "FK_DocumentRunHistories_Documents_DocumentId",
                        column: x => x.DocumentId,
                        principalTable: "Documents",
                        principalColumn: "DocumentId",
                        onDelete: ReferentialAction.SetNull);
                });

            // The history tables need explicit indexes on DocumentId because it is not their key,
            // while the detail tables already get one from their primary key; reading the
            // histories of one document uses this index instead of a table scan.
            migrationBuilder.CreateIndex(
                name: "IX_DocumentHistories_DocumentId",
                table: "DocumentHistories",
                column: "DocumentId");

            migrationBuilder.CreateIndex(
                name: "IX_DocumentRunHistories_DocumentId",
                table: "DocumentRunHistories",
                column: "DocumentId");
        }

        /// <summary>
        /// Drops in reverse dependency order: the four tables holding a foreign key to Documents go
        /// first, so no remaining table still references Documents when it is dropped.
        /// </summary>
        protected override void Down(MigrationBuilder migrationBuilder)
        {
            migrationBuilder.DropTable(name: "DocumentDefinitionDetails");
            migrationBuilder.DropTable(name: "DocumentTemplateDetails");
            migrationBuilder.DropTable(name: "DocumentHistories");
            migrationBuilder.DropTable(name: "DocumentRunHistories");
            migrationBuilder.DropTable(name: "Documents");
            // Settings has no relationships, so its place in this order does not matter.
            migrationBuilder.DropTable(name: "Settings");
        }
    }
}
