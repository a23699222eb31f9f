/*
 * Creates the first schema of the shared SQLite database behind QWDbContext: rule options keyed by
 * a rule identifier, a Settings key-value table, a Users table, and a UserHistories change log
 * linked to Users. Up creates Users before UserHistories because of the foreign key between them.
 * Down drops UserHistories before Users for the same reason, while the two standalone tables can
 * go in any order. Only the UserHistories text columns are declared with NOCASE; elsewhere, text
 * compares case-sensitively.
 */
using Microsoft.EntityFrameworkCore.Infrastructure;
using Microsoft.EntityFrameworkCore.Migrations;
using System;

namespace PELTENOR.Data.Migrations.Shared
{
    /// <summary>
    /// Creates the shared database (QWDATA.QWSDB): settings, users, notification e-mail rules and the old user history.
    /// </summary>
    [DbContext(typeof(QWDbContext))]
    [Migration("20250601000000_Initial")]
    public class Initial : Migration
    {
        protected override void Up(MigrationBuilder migrationBuilder)
        {
            // Two parallel column groups, the plain ones and those prefixed Acknowledgment, each
            // with an enable flag, from and to addresses, subject, and HTML and text templates.
            // RuleIdentifier has no collation, so identifiers that differ only in case are
            // distinct keys.
            migrationBuilder.CreateTable(
                name: "NotificationEmailRuleOptions",
                columns: table => new
                {
                    RuleIdentifier = table.Column<string>(nullable: false),
                    Enabled = table.Column<bool>(nullable: false),
                    FromAddress = table.Column<string>(nullable: true),
                    ToAddress = table.Column<string>(nullable: true),
                    Subject = table.Column<string>(nullable: true),
                    HTMLTemplate = table.Column<string>(nullable: true),
                    TextTemplate = table.Column<string>(nullable: true),
                    AcknowledgmentEnabled = table.Column<bool>(nullable: false),
                    AcknowledgmentFromAddress = table.Column<string>(nullable: true),
                    AcknowledgmentToAddress = table.Column<string>(nullable: true),
                    AcknowledgmentSubject = table.Column<string>(nullable: true),
                    AcknowledgmentHTMLTemplate = table.Column<string>(nullable: true),
                    AcknowledgmentTextTemplate = table.Column<string>(nullable: true),
                    RequireAcknowledgment = table.Column<bool>(nullable: false)
                },
                constraints: table =>
                {
                    table.PrimaryKey("PK_NotificationEmailRuleOptions", x => x.RuleIdentifier);
                });

            // Same shape as the application database's Settings table: a case-sensitive name key
            // with an optional value.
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

            // The Sqlite:Autoincrement annotation makes UserID an INTEGER PRIMARY KEY
            // AUTOINCREMENT, so SQLite assigns the ids and never reuses one from a deleted row,
            // not even the highest. The maxLength of 255 is recorded in the model; SQLite does not
            // enforce lengths on TEXT columns.
            migrationBuilder.CreateTable(
                name: "Users",
                columns: table => new
                {
                    UserID = table.Column<int>(nullable: false)
                        .Annotation("Sqlite:Autoincrement", true),
                    UserName = table.Column<string>(maxLength: 255, nullable: false),
                    Password = table.Column<string>(maxLength: 255, nullable: true),
                    PasswordSalt = table.Column<string>(maxLength: 255, nullable: true),
                    Email = table.Column<string>(nullable: true),
                    FullName = table.Column<string>(maxLength: 255, nullable: true),
                    Domain = table.Column<string>(maxLength: 255, nullable: true),
                    IsLocked = table.Column<bool>(nullable: false),
                    IsDisabled = table.Column<bool>(nullable: false),
                    Roles = table.Column<int>(nullable: false),
                    Permissions = table.Column<int>(nullable: false),
                    Authentications = table.Column<int>(nullable: false),
                    LastLoginDate = table.Column<DateTime>(nullable: true),
                    PasswordExpiryDate = table.Column<DateTime>(nullable: true),
                    UserData = table.Column<string>(nullable: true),
                    LastModifiedDate = table.Column<DateTime>(nullable: true),
                    CreatedDate = table.Column<DateTime>(nullable: true)
                },
                constraints: table =>
                {
                    table.PrimaryKey("PK_Users", x => x.UserID);
                });

            // Each entry copies UserName and makes UserID nullable, so a change record stays
            // readable after its user is gone.
            migrationBuilder.CreateTable(
                name: "UserHistories",
                columns: table => new
                {
                    Id = table.Column<Guid>(nullable: false),
                    ChangeId = table.Column<Guid>(nullable: false),
                    UserName = table.Column<string>(type: "TEXT COLLATE NOCASE", nullable: false),
                    UserID = table.Column<int>(nullable: true),
                    ChangeType = table.Column<string>(type: "TEXT COLLATE NOCASE", nullable: false),
                    ChangedAt = table.Column<DateTime>(nullable: false),
                    ChangedBy = table.Column<string>(type: "TEXT COLLATE NOCASE", nullable: false),
                    ChangedFieldName = table.Column<string>(type: "TEXT COLLATE NOCASE", nullable: false),
                    OldValue = table.Column<string>(type: "TEXT COLLATE NOCASE", nullable: true),
                    NewValue = table.Column<string>(type: "TEXT COLLATE NOCASE", nullable: true)
                },
                constraints: table =>
                {
                    table.PrimaryKey("PK_UserHistories", x => x.Id);
                    // SetNull keeps a user's history when the user row is deleted and only clears
                    // UserID.
                    table.ForeignKey(
                        name: "FK_UserHistories_Users_UserID",
                        column: x => x.UserID,
                        principalTable: "Users",
                        principalColumn: "UserID",
                        onDelete: ReferentialAction.SetNull);
                });

            // Indexes the foreign key so that one user's history can be read without scanning the
            // whole table.
            migrationBuilder.CreateIndex(
                name: "IX_UserHistories_UserID",
                table: "UserHistories",
                column: "UserID");
        }

        protected override void Down(MigrationBuilder migrationBuilder)
        {
            migrationBuilder.DropTable(
                name: "NotificationEmailRuleOptions");

            migrationBuilder.DropTable(
                name: "Settings");

            // UserHistories has to go before Users because its foreign key references Users.
            migrationBuilder.DropTable(
                name: "UserHistories");

            migrationBuilder.DropTable(
                name: "Users");
        }
    }
}
