/*
 * An Entity Framework Core migration for a SQLite store: Up adds an alarm schema of five tables,
 * and Down removes it. The tables form one chain: application variables own alarms, alarms own
 * triggers, and triggers own both actions and limits. Each child row points to its parent through
 * a required foreign key with cascade delete. BuildTargetModel records the full model as it stands
 * once this migration has run, including document and setting entities that Up does not touch.
 */
using PELTENOR.Data;
using Microsoft.EntityFrameworkCore;
using Microsoft.EntityFrameworkCore.Infrastructure;
using Microsoft.EntityFrameworkCore.Metadata;
using Microsoft.EntityFrameworkCore.Migrations;
using Microsoft.EntityFrameworkCore.Storage.ValueConversion;
using System;

namespace PELTENOR.Data.Migrations
{
    /// <summary>
    /// The DbContext attribute binds this migration to QWApplicationDbContext, so the migration
    /// only runs for that context. The Migration attribute's id is the key recorded in the
    /// migrations history table, and migrations are applied in the sort order of their ids.
    /// </summary>
    [DbContext(typeof(QWApplicationDbContext))]
    [Migration("20251110204131_Alarms")]
    public class Alarms : Migration
    {
        /// <summary>
        /// Tables are created parent first, because each foreign key must name a principal table
        /// that already exists. The order is ApplicationVariables, then Alarms, then AlarmTriggers,
        /// then the two trigger children. Indexes come last, once every table they refer to exists.
        /// </summary>
        protected override void Up(MigrationBuilder migrationBuilder)
        {
            // "TEXT COLLATE NOCASE" gives Name SQLite's case-insensitive collation, so "Pump" and
            // "pump" compare equal in lookups and sorts. The Deleted flag is an ordinary column;
            // setting it fires no cascade, so alarms linked to a flagged variable stay in place.
            migrationBuilder.CreateTable(
                name: "ApplicationVariables",
                columns: table => new
                {
                    Id = table.Column<Guid>(nullable: false),
                    VariableNo = table.Column<int>(nullable: false),
                    Name = table.Column<string>(type: "TEXT COLLATE NOCASE", nullable: true),
                    Deleted = table.Column<bool>(nullable: false)
                },
                constraints: table =>
                {
                    // Guid keys are stored as TEXT, as BuildTargetModel below shows, so the key's
                    // string form is what gets compared and joined.
                    table.PrimaryKey("PK_ApplicationVariables", x => x.Id);
                });

            // CreatedBy and RuleName are NOT NULL, so inserting an alarm without them fails in the
            // database, not only in model validation. TargetViewName is nullable, so an alarm may
            // have no target view.
            migrationBuilder.CreateTable(
                name: "Alarms",
                columns: table => new
                {
                    Id = table.Column<Guid>(nullable: false),
                    CreatedBy = table.Column<string>(type: "TEXT COLLATE NOCASE", nullable: false),
                    RuleName = table.Column<string>(type: "TEXT COLLATE NOCASE", nullable: false),
                    CreatedAtUtc = table.Column<DateTime>(nullable: false),
                    TargetViewName = table.Column<string>(type: "TEXT COLLATE NOCASE", nullable: true),
                    RuleRequireAcknowledgement = table.Column<bool>(nullable: false),
                    ApplicationVariableId = table.Column<Guid>(nullable: false)
                },
                constraints: table =>
                {
                    table.PrimaryKey("PK_Alarms", x => x.Id);
                    // Deleting an ApplicationVariables row deletes its alarms. Through the next
                    // foreign keys, that delete also removes their triggers, actions and limits. A
                    // single variable delete can therefore clear a whole subtree.
                    table.ForeignKey(
                        name: "FK_Alarms_ApplicationVariables_ApplicationVariableId",
                        column: x => x.ApplicationVariableId,
                        principalTable: "ApplicationVariables",
                        principalColumn: "Id",
                        onDelete: ReferentialAction.Cascade);
                });

            // LogsheetRecordKey is a nullable DateTime, so a trigger may have no logsheet record.
            // RequireAcknowledgement is stored per trigger, apart from the alarm's
            // RuleRequireAcknowledgement, and nothing in the schema keeps the two in step.
            migrationBuilder.CreateTable(
                name: "AlarmTriggers",
                columns: table => new
                {
                    Id = table.Column<Guid>(nullable: false),
                    AlarmId = table.Column<Guid>(nullable: false),
                    ViewName = table.Column<string>(type: "TEXT COLLATE NOCASE", nullable: true),
                    LogsheetRecordKey = table.Column<DateTime>(nullable: true),
                    RequireAcknowledgement = table.Column<bool>(nullable: false)
                },
                constraints: table =>
                {
                    table.PrimaryKey("PK_AlarmTriggers", x => x.Id);
                    // With cascade delete, removing an alarm removes every trigger row whose
                    // AlarmId points to it. It also removes, one level further down, each of those
                    // triggers' actions and limits.
                    table.ForeignKey(
                        name: "FK_AlarmTriggers_Alarms_AlarmId",
                        column: x => x.AlarmId,
                        principalTable: "Alarms",
                        principalColumn: "Id",
                        onDelete: ReferentialAction.Cascade);
                });

            // Type, Value and CreatedBy are all nullable here, unlike CreatedBy on Alarms. An
            // action row can therefore be stored with only its trigger link and timestamp filled
            // in.
            migrationBuilder.CreateTable(
                name: "AlarmTriggerActions",
                columns: table => new
                {
                    Id = table.Column<Guid>(nullable: false),
                    AlarmTriggerId = table.Column<Guid>(nullable: false),
                    CreatedAtUtc = table.Column<DateTime>(nullable: false),
                    CreatedBy = table.Column<string>(type: "TEXT COLLATE NOCASE", nullable: true),
                    Type = table.Column<string>(type: "TEXT COLLATE NOCASE", nullable: true),
                    Value = table.Column<string>(type: "TEXT COLLATE NOCASE", nullable: true)
                },
                constraints: table =>
                {
                    table.PrimaryKey("PK_AlarmTriggerActions", x => x.Id);
                    table.ForeignKey(
                        name: "FK_AlarmTriggerActions_AlarmTriggers_AlarmTriggerId",
                        column: x => x.AlarmTriggerId,
                        principalTable: "AlarmTriggers",
                        principalColumn: "Id",
                        onDelete: ReferentialAction.Cascade);
                });

            // LimitName is NOT NULL, which makes the unique index on AlarmTriggerId plus LimitName
            // a real constraint: each limit name can appear only once per trigger. Calculated is a
            // plain boolean with no default set here, so writers must supply it.
            migrationBuilder.CreateTable(
                name: "AlarmTriggerLimits",
                columns: table => new
                {
                    Id = table.Column<Guid>(nullable: false),
                    AlarmTriggerId = table.Column<Guid>(nullable: false),
                    LimitName = table.Column<string>(type: "TEXT COLLATE NOCASE", nullable: false),
                    LimitValue = table.Column<string>(type: "TEXT COLLATE NOCASE", nullable: true),
                    Calculated = table.Column<bool>(nullable: false)
                },
                constraints: table =>
                {
                    table.PrimaryKey("PK_AlarmTriggerLimits", x => x.Id);
                    table.ForeignKey(
                        name: "FK_AlarmTriggerLimits_AlarmTriggers_AlarmTriggerId",
                        column: x => x.AlarmTriggerId,
                        principalTable: "AlarmTriggers",
                        principalColumn: "Id",
                        onDelete: ReferentialAction.Cascade);
                });

            // This index backs the foreign key to ApplicationVariables. It lets the database find
            // a variable's alarms for the cascade delete and for joins without scanning all of
            // Alarms.
            migrationBuilder.CreateIndex(
                name: "IX_Alarms_ApplicationVariableId",
                table: "Alarms",
                column: "ApplicationVariableId");

            // A single-column index on CreatedAtUtc serves queries that range over or sort by
            // creation time across all alarms, whatever their target view.
            migrationBuilder.CreateIndex(
                name: "IX_Alarms_CreatedAtUtc",
                table: "Alarms",
                column: "CreatedAtUtc");

            // The composite index has TargetViewName as its leading column. It serves filtering by
            // view and then by or over CreatedAtUtc within that view, and also queries on
            // TargetViewName alone. It follows the column's NOCASE collation.
            migrationBuilder.CreateIndex(
                name: "IX_Alarms_TargetViewName_CreatedAtUtc",
                table: "Alarms",
                columns: new[] { "TargetViewName", "CreatedAtUtc" });

            // This index lets actions be ranged or sorted by creation time across all triggers.
            migrationBuilder.CreateIndex(
                name: "IX_AlarmTriggerActions_CreatedAtUtc",
                table: "AlarmTriggerActions",
                column: "CreatedAtUtc");

            // The leading AlarmTriggerId column also covers the foreign key lookup for the cascade
            // delete from AlarmTriggers, so no separate single-column index on AlarmTriggerId is
            // created. The second column returns a trigger's actions already in time order.
            migrationBuilder.CreateIndex(
                name: "IX_AlarmTriggerActions_AlarmTriggerId_CreatedAtUtc",
                table: "AlarmTriggerActions",
                columns: new[] { "AlarmTriggerId", "CreatedAtUtc" });

            // Uniqueness is checked with LimitName's NOCASE collation, so limits named "High" and
            // "high" on the same trigger conflict. The leading AlarmTriggerId column also serves
            // the foreign key lookup.
            migrationBuilder.CreateIndex(
                name: "IX_AlarmTriggerLimits_AlarmTriggerId_LimitName",
                table: "AlarmTriggerLimits",
                columns: new[] { "AlarmTriggerId", "LimitName" },
                unique: true);

            // LogsheetRecordKey is nullable. SQLite indexes NULL values as well, so triggers
            // without a key are indexed too.
            migrationBuilder.CreateIndex(
                name: "IX_AlarmTriggers_LogsheetRecordKey",
                table: "AlarmTriggers",
                column: "LogsheetRecordKey");

            // ViewName is nullable, and SQLite treats NULLs as distinct in a unique index. One
            // alarm can therefore have many triggers with a NULL ViewName, but only one per
            // non-null view name, compared case-insensitively. AlarmId as the leading column
            // covers the foreign key lookup.
            migrationBuilder.CreateIndex(
                name: "IX_AlarmTriggers_AlarmId_ViewName",
                table: "AlarmTriggers",
                columns: new[] { "AlarmId", "ViewName" },
                unique: true);
        }

        /// <summary>
        /// Down drops the tables in the reverse order of Up, children before parents, so no table
        /// is dropped while another table's foreign key still points to it. Dropping a table also
        /// drops its indexes, so no DropIndex calls are needed.
        /// </summary>
        protected override void Down(MigrationBuilder migrationBuilder)
        {
            // AlarmTriggerActions and AlarmTriggerLimits both depend only on AlarmTriggers, so
            // either of them may go first, but both must go before AlarmTriggers.
            migrationBuilder.DropTable(
                name: "AlarmTriggerActions");

            migrationBuilder.DropTable(
                name: "AlarmTriggerLimits");

            migrationBuilder.DropTable(
                name: "AlarmTriggers");

            migrationBuilder.DropTable(
                name: "Alarms");

            // ApplicationVariables goes last because Alarms referenced it. Any variable rows are
            // lost along with the alarm data.
            migrationBuilder.DropTable(
                name: "ApplicationVariables");
        }

        /// <summary>
        /// BuildTargetModel describes the whole model after this migration, not only what Up
        /// changes. Entity Framework compares it with the current model, so its tables, columns,
        /// indexes and relationships must stay in step with Up. If Up changes but this snapshot
        /// does not, the next generated migration will try to make up the difference.
        /// </summary>
        protected override void BuildTargetModel(ModelBuilder modelBuilder)
        {
            modelBuilder
                .HasAnnotation("ProductVersion", "3.1.32");

            // Each entity is named by its string type name, not by a CLR type. The snapshot
            // therefore stays valid even if the model classes are later renamed or moved.
            modelBuilder.Entity("PELTENOR.Data.ApplicationModels.Alarm", b =>
                {
                    // ValueGeneratedOnAdd on a Guid key means Entity Framework creates a new Guid
                    // on insert when the key still holds its default value. A caller-supplied
                    // non-empty Id is kept as given.
                    b.Property<Guid>("Id")
                        .ValueGeneratedOnAdd()
                        .HasColumnType("TEXT");

                    b.Property<Guid>("ApplicationVariableId")
                        .HasColumnType("TEXT");

                    b.Property<DateTime>("CreatedAtUtc")
                        .HasColumnType("TEXT");

                    b.Property<string>("CreatedBy")
                        .IsRequired()
                        .HasColumnType("TEXT COLLATE NOCASE");

                    b.Property<string>("RuleName")
                        .IsRequired()
                        .HasColumnType("TEXT COLLATE NOCASE");

                    // Booleans map to SQLite INTEGER columns, and Entity Framework stores them as
                    // 0 and 1.
                    b.Property<bool>("RuleRequireAcknowledgement")
                        .HasColumnType("INTEGER");

                    b.Property<string>("TargetViewName")
                        .HasColumnType("TEXT COLLATE NOCASE");

                    b.HasKey("Id");

                    b.HasIndex("ApplicationVariableId");

                    b.HasIndex("CreatedAtUtc");

                    // This is the same composite index that Up creates. Its column order matters:
                    // the index is defined as TargetViewName first, then CreatedAtUtc.
                    b.HasIndex("TargetViewName", "CreatedAtUtc");

                    b.ToTable("Alarms");
                });

            modelBuilder.Entity("PELTENOR.Data.ApplicationModels.AlarmTrigger", b =>
                {
                    b.Property<Guid>("Id")
                        .ValueGeneratedOnAdd()
                        .HasColumnType("TEXT");

                    b.Property<Guid>("AlarmId")
                        .HasColumnType("TEXT");

                    // The nullable DateTime? here matches nullable: true for LogsheetRecordKey in
                    // Up. Making it non-nullable in the model would need a new migration.
                    b.Property<DateTime?>("LogsheetRecordKey")
                        .HasColumnType("TEXT");

                    b.Property<bool>("RequireAcknowledgement")
                        .HasColumnType("INTEGER");

                    b.Property<string>("ViewName")
                        .HasColumnType("TEXT COLLATE NOCASE");

                    b.HasKey("Id");

                    b.HasIndex("LogsheetRecordKey");

                    // IsUnique matches the unique: true in Up for the same two columns.
                    b.HasIndex("AlarmId", "ViewName")
                        .IsUnique();

                    b.ToTable("AlarmTriggers");
                });

            modelBuilder.Entity("PELTENOR.Data.ApplicationModels.AlarmTriggerAction", b =>
                {
                    b.Property<Guid>("Id")
                        .ValueGeneratedOnAdd()
                        .HasColumnType("TEXT");

                    b.Property<Guid>("AlarmTriggerId")
                        .HasColumnType("TEXT");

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

                    b.HasIndex("AlarmTriggerId", "CreatedAtUtc");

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

                    // IsUnique matches the unique: true in Up, so LimitName may appear only once
                    // for each AlarmTriggerId.
                    b.HasIndex("AlarmTriggerId", "LimitName")
                        .IsUnique();

                    b.ToTable("AlarmTriggerLimits");
                });

            modelBuilder.Entity("PELTENOR.Data.ApplicationModels.ApplicationVariable", b =>
                {
                    b.Property<Guid>("Id")
                        .ValueGeneratedOnAdd()
                        .HasColumnType("TEXT");

                    // Deleted is an ordinary mapped boolean, and nothing in this snapshot filters
                    // rows on it.
                    b.Property<bool>("Deleted")
                        .HasColumnType("INTEGER");

                    b.Property<string>("Name")
                        .HasColumnType("TEXT COLLATE NOCASE");

                    b.Property<int>("VariableNo")
                        .HasColumnType("INTEGER");

                    b.HasKey("Id");

                    b.ToTable("ApplicationVariables");
                });

            // From here to Setting, the entities belong to the snapshot only. Up neither creates
            // nor alters their tables, so their columns must already match what is declared here.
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

            // DocumentDefinitionDetail has DocumentId as both its key and its foreign key. That
            // makes it a one-to-one extension of Document, with at most one row per document.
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

                    // DocumentId is a nullable Guid? here. That lets the SetNull delete rule below
                    // keep history rows after their document is deleted.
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

            // Setting is keyed by its Name string with plain TEXT and no NOCASE. SQLite's default
            // binary collation then applies, so setting names are case-sensitive, unlike the
            // NOCASE text columns elsewhere.
            modelBuilder.Entity("PELTENOR.Data.ApplicationModels.Setting", b =>
                {
                    b.Property<string>("Name")
                        .HasColumnType("TEXT");

                    b.Property<string>("Value")
                        .HasColumnType("TEXT");

                    b.HasKey("Name");

                    b.ToTable("Settings");
                });

            // Relationships are declared in a second pass over the same entity names, after all
            // their properties and keys have been registered.
            modelBuilder.Entity("PELTENOR.Data.ApplicationModels.Alarm", b =>
                {
                    // The principal side is given by its string type name. WithMany("Alarms")
                    // names the collection navigation on ApplicationVariable. IsRequired matches
                    // the non-nullable ApplicationVariableId column.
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

            modelBuilder.Entity("PELTENOR.Data.ApplicationModels.DocumentDefinitionDetail", b =>
                {
                    // For a one-to-one relationship, HasForeignKey must name the dependent type,
                    // because either side could hold the key. Naming DocumentDefinitionDetail here
                    // puts the foreign key on its DocumentId.
                    b.HasOne("PELTENOR.Data.ApplicationModels.Document", "Document")
                        .WithOne("DocumentDefinitionDetail")
                        .HasForeignKey("PELTENOR.Data.ApplicationModels.DocumentDefinitionDetail", "DocumentId")
                        .OnDelete(DeleteBehavior.Cascade)
                        .IsRequired();
                });

            modelBuilder.Entity("PELTENOR.Data.ApplicationModels.DocumentHistory", b =>
                {
                    // SetNull without IsRequired makes this relationship optional. Deleting a
                    // Document clears DocumentId on its history rows instead of deleting them, as
                    // it also does for DocumentRunHistory below.
                    b.HasOne("PELTENOR.Data.ApplicationModels.Document", "Document")
                        .WithMany("DocumentHistories")
                        .HasForeignKey("DocumentId")
                        .OnDelete(DeleteBehavior.SetNull);
                });

            modelBuilder.Entity("PELTENOR.Data.ApplicationModels.DocumentRunHistory", b =>
                {
                    b.HasOne("PELTENOR.Data.ApplicationModels.Document", "Document")
                        .WithMany("DocumentRunHistories")
                        .HasForeignKey("DocumentId")
                        .OnDelete(DeleteBehavior.SetNull);
                });

            modelBuilder.Entity("PELTENOR.Data.ApplicationModels.DocumentTemplateDetail", b =>
                {
                    b.HasOne("PELTENOR.Data.ApplicationModels.Document", "Document")
                        .WithOne("DocumentTemplateDetail")
                        .HasForeignKey("PELTENOR.Data.ApplicationModels.DocumentTemplateDetail", "DocumentId")
                        .OnDelete(DeleteBehavior.Cascade)
                        .IsRequired();
                });
        }
    }
}
