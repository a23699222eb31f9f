/*
 * Schema step for the application database. It adds nullable columns to Alarms, AlarmTriggers,
 * AlarmTriggerActions and ApplicationVariables, so existing rows need no value. It then makes
 * VariableNo unique and replaces the Alarms index on ApplicationVariableId with a unique one over
 * ApplicationVariableId, RuleName and CalculationRunId. Down reverses the index changes only.
 */
using Microsoft.EntityFrameworkCore.Infrastructure;
using Microsoft.EntityFrameworkCore.Migrations;
using System;

namespace PELTENOR.Data.Migrations
{
    /// <summary>
    /// The steps between Alarms and AddAlarmIndexes: the columns added to the alarm tables and
    /// variables, and the unique indexes on variable numbers and alarms.
    /// </summary>
    [DbContext(typeof(QWApplicationDbContext))]
    [Migration("20260301000000_AlarmColumns")]
    public class AlarmColumns : Migration
    {
        protected override void Up(MigrationBuilder migrationBuilder)
        {
            // Nullable, so rows already in Alarms get NULL and need no backfill.
            migrationBuilder.AddColumn<Guid>(
                name: "CalculationRunId",
                table: "Alarms",
                nullable: true);

            // TEXT COLLATE NOCASE is given as the store type, so SQLite compares these values
            // without regard to ASCII case.
            migrationBuilder.AddColumn<string>(
                name: "LastValue",
                table: "AlarmTriggers",
                type: "TEXT COLLATE NOCASE",
                nullable: true);

            migrationBuilder.AddColumn<string>(
                name: "AppSchemaVersion",
                table: "AlarmTriggerActions",
                type: "TEXT COLLATE NOCASE",
                nullable: true);

            migrationBuilder.AddColumn<string>(
                name: "AcknowledgedBy",
                table: "AlarmTriggerActions",
                type: "TEXT COLLATE NOCASE",
                nullable: true);

            migrationBuilder.AddColumn<DateTime>(
                name: "DeletedAtUtc",
                table: "ApplicationVariables",
                nullable: true);

            migrationBuilder.AddColumn<int>(
                name: "DeletedFromVariableNo",
                table: "ApplicationVariables",
                nullable: true);

            // Unique, so the migration fails on any database where two rows of
            // ApplicationVariables share a VariableNo.
            migrationBuilder.CreateIndex(
                name: "IX_ApplicationVariables_VariableNo",
                table: "ApplicationVariables",
                column: "VariableNo",
                unique: true);

            // The unique index leads with ApplicationVariableId, so it replaces the single-column
            // one.
            migrationBuilder.DropIndex(
                name: "IX_Alarms_ApplicationVariableId",
                table: "Alarms");

            // SQLite treats NULLs as distinct in a unique index, so alarms whose CalculationRunId
            // is null do not clash with each other on this index.
            migrationBuilder.CreateIndex(
                name: "IX_Alarms_ApplicationVariableId_RuleName_CalculationRunId",
                table: "Alarms",
                columns: new[] { "ApplicationVariableId", "RuleName", "CalculationRunId" },
                unique: true);
        }

        protected override void Down(MigrationBuilder migrationBuilder)
        {
            migrationBuilder.DropIndex(
                name: "IX_Alarms_ApplicationVariableId_RuleName_CalculationRunId",
                table: "Alarms");

            // Restores the plain, non-unique index on ApplicationVariableId.
            migrationBuilder.CreateIndex(
                name: "IX_Alarms_ApplicationVariableId",
                table: "Alarms",
                column: "ApplicationVariableId");

            migrationBuilder.DropIndex(
                name: "IX_ApplicationVariables_VariableNo",
                table: "ApplicationVariables");

            // SQLite cannot drop columns: the added columns stay.
        }
    }
}
