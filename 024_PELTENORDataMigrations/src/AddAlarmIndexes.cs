/*
 * An Entity Framework Core migration that changes only indexes on the alarm trigger tables and
 * leaves every table and column as it was. Up drops the two-column AlarmTriggerActions index on
 * (AlarmTriggerId, CreatedAtUtc). It then adds two AlarmTriggers indexes led by ViewName and two
 * AlarmTriggerActions indexes led by AlarmTriggerId and Type. Down drops those four indexes and
 * recreates the old one under its old name, so Up followed by Down restores the earlier index set.
 * BuildTargetModel describes the whole model as it stands after Up, and EF Core compares against
 * it when it computes the next migration.
 */
using System;
using Microsoft.EntityFrameworkCore;
using Microsoft.EntityFrameworkCore.Infrastructure;
using Microsoft.EntityFrameworkCore.Metadata;
using Microsoft.EntityFrameworkCore.Migrations;
using PELTENOR.Data;

namespace PELTENOR.Data.Migrations
{
    /// <summary>
    /// The DbContext attribute binds this migration to QWApplicationDbContext. The Migration id is
    /// compared as a string to place this migration in sequence among the others, so it must stay
    /// unique and keep its sortable prefix.
    /// </summary>
    [DbContext(typeof(QWApplicationDbContext))]
    [Migration("20260615200108_AddAlarmIndexes")]
    public class AddAlarmIndexes : Migration
    {
        /// <summary>
        /// The old index is dropped before the new ones are created, and the drop uses the exact
        /// stored name. Lookups on AlarmTriggerId alone can still use the leading column of either
        /// new AlarmTriggerActions index. Ordering one trigger's actions by CreatedAtUtc without an
        /// equality filter on Type no longer has a matching index, because Type now sits between
        /// those two columns.
        /// </summary>
        protected override void Up(MigrationBuilder migrationBuilder)
        {
            // The name must match the existing index exactly, because the drop is by name and not
            // by column list; a mismatch makes the migration fail at this step.
            migrationBuilder.DropIndex(
                name: "IX_AlarmTriggerActions_AlarmTriggerId_CreatedAtUtc",
                table: "AlarmTriggerActions");

            // With ViewName first, a query such as ViewName = 'A' AND LogsheetRecordKey > some
            // time can seek to the 'A' entries and then scan a contiguous key range. ViewName is
            // declared COLLATE NOCASE, and an SQLite index takes the column's collation by
            // default, so 'A' and 'a' land in the same part of the index.
            migrationBuilder.CreateIndex(
                name: "IX_AlarmTriggers_ViewName_LogsheetRecordKey",
                table: "AlarmTriggers",
                columns: new[] { "ViewName", "LogsheetRecordKey" });

            // RequireAcknowledgement is stored as INTEGER 0 or 1, so within one ViewName this
            // index splits rows into at most two groups.
            migrationBuilder.CreateIndex(
                name: "IX_AlarmTriggers_ViewName_RequireAcknowledgement",
                table: "AlarmTriggers",
                columns: new[] { "ViewName", "RequireAcknowledgement" });

            // This index serves equality on AlarmTriggerId and Type followed by ordering or a
            // range on CreatedAtUtc. CreatedAtUtc is stored as TEXT, so the index orders it as
            // strings; that matches time order only while every value is written in the same
            // fixed-width format.
            migrationBuilder.CreateIndex(
                name: "IX_AlarmTriggerActions_AlarmTriggerId_Type_CreatedAtUtc",
                table: "AlarmTriggerActions",
                columns: new[] { "AlarmTriggerId", "Type", "CreatedAtUtc" });

            // The index is not unique, so the same trigger, Type and Value may appear on many
            // action rows; it only speeds up lookups of a given value.
            migrationBuilder.CreateIndex(
                name: "IX_AlarmTriggerActions_AlarmTriggerId_Type_Value",
                table: "AlarmTriggerActions",
                columns: new[] { "AlarmTriggerId", "Type", "Value" });
        }

        /// <summary>
        /// The drop names must match the ones Up created. The old index is recreated last under the
        /// name Up drops, so running Up again after Down finds it.
        /// </summary>
        protected override void Down(MigrationBuilder migrationBuilder)
        {
            migrationBuilder.DropIndex(
                name: "IX_AlarmTriggers_ViewName_LogsheetRecordKey",
                table: "AlarmTriggers");

            migrationBuilder.DropIndex(
                name: "IX_AlarmTriggers_ViewName_RequireAcknowledgement",
                table: "AlarmTriggers");

            migrationBuilder.DropIndex(
                name: "IX_AlarmTriggerActions_AlarmTriggerId_Type_CreatedAtUtc",
                table: "AlarmTriggerActions");

            migrationBuilder.DropIndex(
                name: "IX_AlarmTriggerActions_AlarmTriggerId_Type_Value",
                table: "AlarmTriggerActions");

            // This restores the exact column list and name that Up removes, which keeps the two
            // methods symmetric.
            migrationBuilder.CreateIndex(
                name: "IX_AlarmTriggerActions_AlarmTriggerId_CreatedAtUtc",
                table: "AlarmTriggerActions",
                columns: new[] { "AlarmTriggerId", "CreatedAtUtc" });
        }

        protected override void BuildTargetModel(ModelBuilder modelBuilder)
        {
#pragma warning disable 612, 618
            // The annotation records which EF Core release built this snapshot.
            modelBuilder
                .HasAnnotation("ProductVersion", "3.1.32");

            // Guid and DateTime values are stored as TEXT, and booleans are stored as INTEGER,
            // across every entity below.
            modelBuilder.Entity("PELTENOR.Data.ApplicationModels.Alarm", b =>
                {
                    b.Property<Guid>("Id")
                        .ValueGeneratedOnAdd()
                        .HasColumnType("TEXT");

                    b.Property<Guid>("ApplicationVariableId")
                        .HasColumnType("TEXT");

                    b.Property<Guid?>("CalculationRunId")
                        .HasColumnType("TEXT");

                    b.Property<DateTime>("CreatedAtUtc")
                        .HasColumnType("TEXT");

                    // COLLATE NOCASE makes SQLite compare this column without regard to ASCII
                    // case, both in queries and in any unique index that includes it.
                    b.Property<string>("CreatedBy")
                        .IsRequired()
                        .HasColumnType("TEXT COLLATE NOCASE");

                    b.Property<string>("RuleName")
                        .IsRequired()
                        .HasColumnType("TEXT COLLATE NOCASE");

                    b.Property<bool>("RuleRequireAcknowledgement")
                        .HasColumnType("INTEGER");

                    b.Property<string>("TargetViewName")
                        .HasColumnType("TEXT COLLATE NOCASE");

                    b.HasKey("Id");

                    b.HasIndex("CreatedAtUtc");

                    b.HasIndex("TargetViewName", "CreatedAtUtc");

                    // RuleName is NOCASE, so 'High' and 'high' count as duplicates for the same
                    // variable and run. CalculationRunId is nullable, and SQLite treats NULLs as
                    // distinct in unique indexes. Two alarms with the same variable and rule and a
                    // NULL run id therefore do not conflict.
                    b.HasIndex("ApplicationVariableId", "RuleName", "CalculationRunId")
                        .IsUnique();

                    b.ToTable("Alarms");
                });

            // The shape matches what Up produces: both ViewName-led indexes appear alongside the
            // older ones.
            modelBuilder.Entity("PELTENOR.Data.ApplicationModels.AlarmTrigger", b =>
                {
                    b.Property<Guid>("Id")
                        .ValueGeneratedOnAdd()
                        .HasColumnType("TEXT");

                    b.Property<Guid>("AlarmId")
                        .HasColumnType("TEXT");

                    b.Property<string>("LastValue")
                        .HasColumnType("TEXT COLLATE NOCASE");

                    // The nullable DateTime is stored as TEXT. Rows where it is NULL still appear
                    // in both indexes that contain it.
                    b.Property<DateTime?>("LogsheetRecordKey")
                        .HasColumnType("TEXT");

                    b.Property<bool>("RequireAcknowledgement")
                        .HasColumnType("INTEGER");

                    b.Property<string>("ViewName")
                        .HasColumnType("TEXT COLLATE NOCASE");

                    b.HasKey("Id");

                    b.HasIndex("LogsheetRecordKey");

                    // Each alarm may have at most one trigger per ViewName, compared without case.
                    // Because ViewName is nullable and SQLite NULLs are distinct, one alarm may
                    // still have several triggers whose ViewName is NULL.
                    b.HasIndex("AlarmId", "ViewName")
                        .IsUnique();

                    // These two entries must stay in step with the CreateIndex calls in Up. If
                    // they differ, the next migration computed against this snapshot would add or
                    // drop indexes that nobody intended.
                    b.HasIndex("ViewName", "LogsheetRecordKey");

                    b.HasIndex("ViewName", "RequireAcknowledgement");

                    b.ToTable("AlarmTriggers");
                });

            // AlarmTriggerAction lists its two new composite indexes and no longer lists the
            // (AlarmTriggerId, CreatedAtUtc) index that Up drops.
            modelBuilder.Entity("PELTENOR.Data.ApplicationModels.AlarmTriggerAction", b =>
                {
                    b.Property<Guid>("Id")
                        .ValueGeneratedOnAdd()
                        .HasColumnType("TEXT");

                    b.Property<string>("AcknowledgedBy")
                        .HasColumnType("TEXT COLLATE NOCASE");

                    b.Property<Guid>("AlarmTriggerId")
                        .HasColumnType("TEXT");

                    b.Property<string>("AppSchemaVersion")
                        .HasColumnType("TEXT COLLATE NOCASE");

                    b.Property<DateTime>("CreatedAtUtc")
                        .HasColumnType("TEXT");

                    b.Property<string>("CreatedBy")
                        .HasColumnType("TEXT COLLATE NOCASE");

                    b.Property<string>("Type")
                        .HasColumnType("TEXT COLLATE NOCASE");

                    b.Property<string>("Value")
                        .HasColumnType("TEXT COLLATE NOCASE");

                    b.HasKey("Id");

                    // The single-column CreatedAtUtc index is kept, so time-range queries across
                    // all triggers still have an index after the composite one is removed.
                    b.HasIndex("CreatedAtUtc");

                    b.HasIndex("AlarmTriggerId", "Type", "CreatedAtUtc");

                    b.HasIndex("AlarmTriggerId", "Type", "Value");

                    b.ToTable("AlarmTriggerActions");
                });

            // A limit row belongs to one trigger and carries a required LimitName.
            modelBuilder.Entity("PELTENOR.Data.ApplicationModels.AlarmTriggerLimit", b =>
                {
                    b.Property<Guid>("Id")
                        .ValueGeneratedOnAdd()
                        .HasColumnType("TEXT");

                    b.Property<Guid>("AlarmTriggerId")
                        .HasColumnType("TEXT");

                    b.Property<bool>("Calculated")
                        .HasColumnType("INTEGER");

                    b.Property<string>("LimitName")
                        .IsRequired()
                        .HasColumnType("TEXT COLLATE NOCASE");

                    b.Property<string>("LimitValue")
                        .HasColumnType("TEXT COLLATE NOCASE");

                    b.HasKey("Id");

                    // LimitName is NOCASE, so 'Max' and 'max' cannot both exist for the same
                    // trigger.
                    b.HasIndex("AlarmTriggerId", "LimitName")
                        .IsUnique();

                    b.ToTable("AlarmTriggerLimits");
                });

            // VariableNo is unique across all rows. The index has no filter on Deleted, so a row
            // flagged as deleted still holds its VariableNo.
            modelBuilder.Entity("PELTENOR.Data.ApplicationModels.ApplicationVariable", b =>
                {
                    b.Property<Guid>("Id")
                        .ValueGeneratedOnAdd()
                        .HasColumnType("TEXT");

                    b.Property<bool>("Deleted")
                        .HasColumnType("INTEGER");

                    b.Property<DateTime?>("DeletedAtUtc")
                        .HasColumnType("TEXT");

                    b.Property<int?>("DeletedFromVariableNo")
                        .HasColumnType("INTEGER");

                    b.Property<string>("Name")
                        .HasColumnType("TEXT COLLATE NOCASE");

                    b.Property<int>("VariableNo")
                        .HasColumnType("INTEGER");

                    b.HasKey("Id");

                    b.HasIndex("VariableNo")
                        .IsUnique();

                    b.ToTable("ApplicationVariables");
                });

            // The key is DocumentId, not Id. The two detail entities below reuse that same Guid as
            // their own key.
            modelBuilder.Entity("PELTENOR.Data.ApplicationModels.Document", b =>
                {
                    b.Property<Guid>("DocumentId")
                        .ValueGeneratedOnAdd()
                        .HasColumnType("TEXT");

                    b.Property<string>("DefaultFontJson")
                        .HasColumnType("TEXT COLLATE NOCASE");

                    b.Property<string>("DefaultOutputPath")
                        .HasColumnType("TEXT COLLATE NOCASE");

                    b.Property<int>("DefaultOutputType")
                        .HasColumnType("INTEGER");

                    b.Property<string>("Description")
                        .HasColumnType("TEXT COLLATE NOCASE");

                    b.Property<int>("DocumentType")
                        .HasColumnType("INTEGER");

                    b.Property<bool>("MacrosEnabled")
                        .HasColumnType("INTEGER");

                    b.Property<string>("Name")
                        .IsRequired()
                        .HasColumnType("TEXT COLLATE NOCASE");

                    b.Property<int>("Orientation")
                        .HasColumnType("INTEGER");

                    b.Property<string>("ViewName")
                        .HasColumnType("TEXT COLLATE NOCASE");

                    b.HasKey("DocumentId");

                    b.ToTable("Documents");
                });

            // DocumentId is both the primary key and the foreign key to Document here. This makes
            // the relationship strictly one-to-one: at most one definition detail can exist per
            // document.
            modelBuilder.Entity("PELTENOR.Data.ApplicationModels.DocumentDefinitionDetail", b =>
                {
                    b.Property<Guid>("DocumentId")
                        .HasColumnType("TEXT");

                    b.Property<string>("DocumentJson")
                        .IsRequired()
                        .HasColumnType("TEXT COLLATE NOCASE");

                    b.HasKey("DocumentId");

                    b.ToTable("DocumentDefinitionDetails");
                });

            // DocumentId is nullable here, so a history row can exist with no document attached;
            // see the SetNull rule below.
            modelBuilder.Entity("PELTENOR.Data.ApplicationModels.DocumentHistory", b =>
                {
                    b.Property<Guid>("Id")
                        .ValueGeneratedOnAdd()
                        .HasColumnType("TEXT");

                    b.Property<string>("Action")
                        .IsRequired()
                        .HasColumnType("TEXT COLLATE NOCASE");

                    b.Property<string>("CreatedBy")
                        .IsRequired()
                        .HasColumnType("TEXT COLLATE NOCASE");

                    b.Property<DateTime>("CreatedDateUtc")
                        .HasColumnType("TEXT");

                    b.Property<string>("CreatedOnComputer")
                        .IsRequired()
                        .HasColumnType("TEXT COLLATE NOCASE");

                    b.Property<Guid?>("DocumentId")
                        .HasColumnType("TEXT");

                    b.Property<string>("SourceDocumentName")
                        .IsRequired()
                        .HasColumnType("TEXT COLLATE NOCASE");

                    b.HasKey("Id");

                    b.HasIndex("DocumentId");

                    b.ToTable("DocumentHistories");
                });

            modelBuilder.Entity("PELTENOR.Data.ApplicationModels.DocumentRunHistory", b =>
                {
                    b.Property<Guid>("Id")
                        .ValueGeneratedOnAdd()
                        .HasColumnType("TEXT");

                    b.Property<string>("ComputerName")
                        .HasColumnType("TEXT COLLATE NOCASE");

                    b.Property<Guid?>("DocumentId")
                        .HasColumnType("TEXT");

                    b.Property<string>("OutputDocumentPath")
                        .HasColumnType("TEXT COLLATE NOCASE");

                    b.Property<DateTime>("RunDateUtc")
                        .HasColumnType("TEXT");

                    b.Property<string>("SourceDocumentName")
                        .HasColumnType("TEXT COLLATE NOCASE");

                    b.Property<string>("SourceTemplatePath")
                        .HasColumnType("TEXT COLLATE NOCASE");

                    b.Property<string>("User")
                        .HasColumnType("TEXT COLLATE NOCASE");

                    b.HasKey("Id");

                    b.HasIndex("DocumentId");

                    b.ToTable("DocumentRunHistories");
                });

            // This entity follows the same shared-key pattern as DocumentDefinitionDetail, giving
            // at most one template detail per document.
            modelBuilder.Entity("PELTENOR.Data.ApplicationModels.DocumentTemplateDetail", b =>
                {
                    b.Property<Guid>("DocumentId")
                        .HasColumnType("TEXT");

                    b.Property<string>("TemplatePath")
                        .IsRequired()
                        .HasColumnType("TEXT COLLATE NOCASE");

                    b.HasKey("DocumentId");

                    b.ToTable("DocumentTemplateDetails");
                });

            // Setting uses plain TEXT without NOCASE, so its key compares by bytes: 'Theme' and
            // 'theme' are two separate settings.
            modelBuilder.Entity("PELTENOR.Data.ApplicationModels.Setting", b =>
                {
                    b.Property<string>("Name")
                        .HasColumnType("TEXT");

                    b.Property<string>("Value")
                        .HasColumnType("TEXT");

                    b.HasKey("Name");

                    b.ToTable("Settings");
                });

            // The relationships are listed after all entities so each one refers to types that are
            // already defined. The first four form a cascade chain. Deleting an
            // ApplicationVariable deletes its Alarms, which deletes their AlarmTriggers, which in
            // turn deletes those triggers' actions and limits.
            modelBuilder.Entity("PELTENOR.Data.ApplicationModels.Alarm", b =>
                {
                    b.HasOne("PELTENOR.Data.ApplicationModels.ApplicationVariable", "ApplicationVariable")
                        .WithMany("Alarms")
                        .HasForeignKey("ApplicationVariableId")
                        .OnDelete(DeleteBehavior.Cascade)
                        .IsRequired();
                });

            modelBuilder.Entity("PELTENOR.Data.ApplicationModels.AlarmTrigger", b =>
                {
                    b.HasOne("PELTENOR.Data.ApplicationModels.Alarm", "Alarm")
                        .WithMany("AlarmTriggers")
                        .HasForeignKey("AlarmId")
                        .OnDelete(DeleteBehavior.Cascade)
                        .IsRequired();
                });

            modelBuilder.Entity("PELTENOR.Data.ApplicationModels.AlarmTriggerAction", b =>
                {
                    b.HasOne("PELTENOR.Data.ApplicationModels.AlarmTrigger", "AlarmTrigger")
                        .WithMany("AlarmTriggerActions")
                        .HasForeignKey("AlarmTriggerId")
                        .OnDelete(DeleteBehavior.Cascade)
                        .IsRequired();
                });

            modelBuilder.Entity("PELTENOR.Data.ApplicationModels.AlarmTriggerLimit", b =>
                {
                    b.HasOne("PELTENOR.Data.ApplicationModels.AlarmTrigger", "AlarmTrigger")
                        .WithMany("AlarmTriggerLimits")
                        .HasForeignKey("AlarmTriggerId")
                        .OnDelete(DeleteBehavior.Cascade)
                        .IsRequired();
                });

            // Cascade delete removes the definition detail together with its Document. IsRequired
            // means a detail cannot exist without its Document.
            modelBuilder.Entity("PELTENOR.Data.ApplicationModels.DocumentDefinitionDetail", b =>
                {
                    b.HasOne("PELTENOR.Data.ApplicationModels.Document", "Document")
                        .WithOne("DocumentDefinitionDetail")
                        .HasForeignKey("PELTENOR.Data.ApplicationModels.DocumentDefinitionDetail", "DocumentId")
                        .OnDelete(DeleteBehavior.Cascade)
                        .IsRequired();
                });

            // SetNull keeps a history row when its Document is deleted and clears DocumentId. This
            // is why that column is nullable and the relationship is not marked required.
            modelBuilder.Entity("PELTENOR.Data.ApplicationModels.DocumentHistory", b =>
                {
                    b.HasOne("PELTENOR.Data.ApplicationModels.Document", "Document")
                        .WithMany("DocumentHistories")
                        .HasForeignKey("DocumentId")
                        .OnDelete(DeleteBehavior.SetNull);
                });

            // Run history uses the same SetNull rule, so records of past runs outlive the Document
            // they came from.
            modelBuilder.Entity("PELTENOR.Data.ApplicationModels.DocumentRunHistory", b =>
                {
                    b.HasOne("PELTENOR.Data.ApplicationModels.Document", "Document")
                        .WithMany("DocumentRunHistories")
                        .HasForeignKey("DocumentId")
                        .OnDelete(DeleteBehavior.SetNull);
                });

            // The template detail is cascade-deleted with its Document, matching the definition
            // detail's rule.
            modelBuilder.Entity("PELTENOR.Data.ApplicationModels.DocumentTemplateDetail", b =>
                {
                    b.HasOne("PELTENOR.Data.ApplicationModels.Document", "Document")
                        .WithOne("DocumentTemplateDetail")
                        .HasForeignKey("PELTENOR.Data.ApplicationModels.DocumentTemplateDetail", "DocumentId")
                        .OnDelete(DeleteBehavior.Cascade)
                        .IsRequired();
                });
#pragma warning restore 612, 618
        }
    }
}
