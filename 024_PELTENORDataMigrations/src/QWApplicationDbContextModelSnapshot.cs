/*
 * Records the whole EF Core model of QWApplicationDbContext as the migrations tooling last saw it;
 * when a new migration is added, the tooling compares the current model with this one to derive
 * the schema changes, so it has to match what the migrations actually build. BuildModel first
 * declares each entity's columns, keys and indexes, and then, in a second pass, wires up the
 * relationships and their delete behaviour. Entities are named by full type-name strings rather
 * than CLR types, so the snapshot keeps describing the model even if those classes change. Two
 * groups appear: the alarm chain, from variable to alarm to trigger to trigger actions and limits,
 * and the document tables with their histories, plus Settings.
 */
using System;
using Microsoft.EntityFrameworkCore;
using Microsoft.EntityFrameworkCore.Infrastructure;
using Microsoft.EntityFrameworkCore.Storage.ValueConversion;
using PELTENOR.Data;

namespace PELTENOR.Data.Migrations
{
    [DbContext(typeof(QWApplicationDbContext))]
    partial class QWApplicationDbContextModelSnapshot : ModelSnapshot
    {
        protected override void BuildModel(ModelBuilder modelBuilder)
        {
#pragma warning disable 612, 618
            // Warnings 612 and 618, use of obsolete members, are silenced around the body so that
            // calls to APIs marked obsolete do not produce warnings; the annotation stores the
            // version of the tools that wrote the model.
            modelBuilder
                .HasAnnotation("ProductVersion", "3.1.32");

            // The SQLite provider stores Guid and DateTime as TEXT and bool as INTEGER, as spelled
            // out in each column type. ValueGeneratedOnAdd on Id makes EF assign a new Guid when
            // an entity with an empty key is added.
            modelBuilder.Entity("PELTENOR.Data.ApplicationModels.Alarm", b =>
                {
                    b.Property<Guid>("Id")
                        .ValueGeneratedOnAdd()
                        .HasColumnType("TEXT");

                    b.Property<Guid>("ApplicationVariableId")
                        .HasColumnType("TEXT");

                    // Nullable, so an alarm need not belong to a calculation run; this matters for
                    // the unique index below.
                    b.Property<Guid?>("CalculationRunId")
                        .HasColumnType("TEXT");

                    b.Property<DateTime>("CreatedAtUtc")
                        .HasColumnType("TEXT");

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

                    // Supports ordering alarms and filtering them by creation time without
                    // scanning the table.
                    b.HasIndex("CreatedAtUtc");

                    // Lets a query pick one TargetViewName and then range or order on CreatedAtUtc
                    // from a single index; because the column is NOCASE, the view-name part of the
                    // index ignores case.
                    b.HasIndex("TargetViewName", "CreatedAtUtc");

                    // Allows one alarm per variable, rule name and calculation run. SQLite treats
                    // NULLs as distinct in unique indexes, so two rows with the same variable and
                    // rule and a null CalculationRunId do not collide. RuleName is NOCASE, so
                    // 'Limit' and 'limit' for the same variable and run do collide.
                    b.HasIndex("ApplicationVariableId", "RuleName", "CalculationRunId")
                        .IsUnique();

                    b.ToTable("Alarms");
                });

            modelBuilder.Entity("PELTENOR.Data.ApplicationModels.AlarmTrigger", b =>
                {
                    b.Property<Guid>("Id")
                        .ValueGeneratedOnAdd()
                        .HasColumnType("TEXT");

                    b.Property<Guid>("AlarmId")
                        .HasColumnType("TEXT");

                    b.Property<string>("LastValue")
                        .HasColumnType("TEXT COLLATE NOCASE");

                    b.Property<DateTime?>("LogsheetRecordKey")
                        .HasColumnType("TEXT");

                    b.Property<bool>("RequireAcknowledgement")
                        .HasColumnType("INTEGER");

                    b.Property<string>("ViewName")
                        .HasColumnType("TEXT COLLATE NOCASE");

                    b.HasKey("Id");

                    b.HasIndex("LogsheetRecordKey");

                    // At most one trigger per alarm and view name. ViewName is nullable, so
                    // several triggers with a null ViewName can still share one alarm.
                    b.HasIndex("AlarmId", "ViewName")
                        .IsUnique();

                    // Both this index and the next one lead with ViewName, so per-view queries can
                    // narrow further by record key or by the acknowledgement flag from the index
                    // alone.
                    b.HasIndex("ViewName", "LogsheetRecordKey");

                    b.HasIndex("ViewName", "RequireAcknowledgement");

                    b.ToTable("AlarmTriggers");
                });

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

                    b.HasIndex("CreatedAtUtc");

                    // The two composite indexes share the AlarmTriggerId, Type prefix: this one
                    // orders a trigger's actions of one type by time, and the next finds them by
                    // Value.
                    b.HasIndex("AlarmTriggerId", "Type", "CreatedAtUtc");

                    b.HasIndex("AlarmTriggerId", "Type", "Value");

                    b.ToTable("AlarmTriggerActions");
                });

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

                    // Limit names are unique per trigger and compared without case, so a 'high'
                    // limit is rejected on a trigger that already has 'High'.
                    b.HasIndex("AlarmTriggerId", "LimitName")
                        .IsUnique();

                    b.ToTable("AlarmTriggerLimits");
                });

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

                    // The unique index is not filtered on Deleted, so a row flagged as deleted
                    // still holds its VariableNo and no other row can take that number.
                    b.HasIndex("VariableNo")
                        .IsUnique();

                    b.ToTable("ApplicationVariables");
                });

            // Must stay in step with the Documents migration: the same columns, with SQLite types
            // spelled out, int and bool as INTEGER and Guid as TEXT.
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

            // No ValueGeneratedOnAdd here, unlike Document: the key is also the foreign key to
            // Document, so it has to carry the owning document's id.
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

                    // Nullable to match the migration, which lets SetNull clear it when the
                    // document goes away.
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

                    // Nullable for the same SetNull rule as in DocumentHistory.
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

            // Both columns are plain TEXT without NOCASE, matching the Settings migration, so
            // setting names are case-sensitive keys.
            modelBuilder.Entity("PELTENOR.Data.ApplicationModels.Setting", b =>
                {
                    b.Property<string>("Name")
                        .HasColumnType("TEXT");

                    b.Property<string>("Value")
                        .HasColumnType("TEXT");

                    b.HasKey("Name");

                    b.ToTable("Settings");
                });

            // Second pass: relationships. IsRequired makes ApplicationVariableId non-nullable, and
            // with Cascade along the whole alarm chain, deleting one ApplicationVariable removes
            // its alarms, their triggers, and each trigger's actions and limits in a single
            // delete.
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
                    // Each trigger must belong to an alarm and goes away when that alarm is
                    // deleted.
                    b.HasOne("PELTENOR.Data.ApplicationModels.Alarm", "Alarm")
                        .WithMany("AlarmTriggers")
                        .HasForeignKey("AlarmId")
                        .OnDelete(DeleteBehavior.Cascade)
                        .IsRequired();
                });

            modelBuilder.Entity("PELTENOR.Data.ApplicationModels.AlarmTriggerAction", b =>
                {
                    // Actions belong to exactly one trigger and are removed with it.
                    b.HasOne("PELTENOR.Data.ApplicationModels.AlarmTrigger", "AlarmTrigger")
                        .WithMany("AlarmTriggerActions")
                        .HasForeignKey("AlarmTriggerId")
                        .OnDelete(DeleteBehavior.Cascade)
                        .IsRequired();
                });

            modelBuilder.Entity("PELTENOR.Data.ApplicationModels.AlarmTriggerLimit", b =>
                {
                    // Limits likewise cascade from their trigger; together with the unique name
                    // index, each trigger holds at most one limit per name.
                    b.HasOne("PELTENOR.Data.ApplicationModels.AlarmTrigger", "AlarmTrigger")
                        .WithMany("AlarmTriggerLimits")
                        .HasForeignKey("AlarmTriggerId")
                        .OnDelete(DeleteBehavior.Cascade)
                        .IsRequired();
                });

            // WithOne plus a foreign key declared on the detail type makes Document the principal
            // of a one-to-one relationship, with the detail's key doubling as that foreign key.
            modelBuilder.Entity("PELTENOR.Data.ApplicationModels.DocumentDefinitionDetail", b =>
                {
                    b.HasOne("PELTENOR.Data.ApplicationModels.Document", "Document")
                        .WithOne("DocumentDefinitionDetail")
                        .HasForeignKey("PELTENOR.Data.ApplicationModels.DocumentDefinitionDetail", "DocumentId")
                        .OnDelete(DeleteBehavior.Cascade)
                        .IsRequired();
                });

            // Optional, because there is no IsRequired, and SetNull: deleting a document clears
            // DocumentId on its history rows, both in the database and on tracked entities,
            // instead of deleting them.
            modelBuilder.Entity("PELTENOR.Data.ApplicationModels.DocumentHistory", b =>
                {
                    b.HasOne("PELTENOR.Data.ApplicationModels.Document", "Document")
                        .WithMany("DocumentHistories")
                        .HasForeignKey("DocumentId")
                        .OnDelete(DeleteBehavior.SetNull);
                });

            // Same optional SetNull relationship as DocumentHistory, so run records outlive the
            // document they ran.
            modelBuilder.Entity("PELTENOR.Data.ApplicationModels.DocumentRunHistory", b =>
                {
                    b.HasOne("PELTENOR.Data.ApplicationModels.Document", "Document")
                        .WithMany("DocumentRunHistories")
                        .HasForeignKey("DocumentId")
                        .OnDelete(DeleteBehavior.SetNull);
                });

            // Same one-to-one cascade pattern as DocumentDefinitionDetail, for the template path.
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
