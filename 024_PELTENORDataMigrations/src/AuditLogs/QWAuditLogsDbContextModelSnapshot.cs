/*
 * EF Core model snapshot for the audit-log context: the model that the migrations tooling compares
 * against when a new migration is added. It describes the five audit entities with their SQLite
 * store types, keys and required flags. It has to stay in step with the migrations, or the next
 * generated migration will show changes that were already applied. Entities are named by full
 * type-name strings, so the snapshot does not depend on the current shape of the model classes.
 */
using System;
using Microsoft.EntityFrameworkCore;
using Microsoft.EntityFrameworkCore.Infrastructure;
using Microsoft.EntityFrameworkCore.Storage.ValueConversion;
using PELTENOR.Data;

namespace PELTENOR.Data.Migrations.AuditLogs
{
    [DbContext(typeof(QWAuditLogsDbContext))]
    partial class QWAuditLogsDbContextModelSnapshot : ModelSnapshot
    {
        protected override void BuildModel(ModelBuilder modelBuilder)
        {
#pragma warning disable 612, 618
            // ProductVersion records the EF Core version the model was built with.
            modelBuilder
                .HasAnnotation("ProductVersion", "3.1.32");

            // Each entity block lists its properties in name order, then its key and its table
            // name.
            modelBuilder.Entity("PELTENOR.Data.AuditLogModels.AuthenticationAuditLog", b =>
                {
                    // A long key with ValueGeneratedOnAdd and INTEGER type is assigned by SQLite
                    // on insert.
                    b.Property<long>("Id")
                        .ValueGeneratedOnAdd()
                        .HasColumnType("INTEGER");

                    b.Property<string>("Application")
                        .HasColumnType("TEXT COLLATE NOCASE");

                    b.Property<string>("ApplicationPath")
                        .HasColumnType("TEXT COLLATE NOCASE");

                    // IsRequired maps to NOT NULL; properties without it match the nullable
                    // columns created in Initial.
                    b.Property<string>("AuthenticationType")
                        .IsRequired()
                        .HasColumnType("TEXT COLLATE NOCASE");

                    // SQLite has no date type, so DateTime values are stored as TEXT.
                    b.Property<DateTime>("CreatedAtUtc")
                        .HasColumnType("TEXT");

                    b.Property<string>("FailureReason")
                        .HasColumnType("TEXT COLLATE NOCASE");

                    // bool is stored as INTEGER, 0 or 1.
                    b.Property<bool>("IsSuccessful")
                        .HasColumnType("INTEGER");

                    b.Property<string>("MachineName")
                        .IsRequired()
                        .HasColumnType("TEXT COLLATE NOCASE");

                    b.Property<DateTime>("OccurredAtUtc")
                        .HasColumnType("TEXT");

                    b.Property<string>("Source")
                        .IsRequired()
                        .HasColumnType("TEXT COLLATE NOCASE");

                    // The nullable int? matches TargetUserId, the one optional number in this
                    // entity.
                    b.Property<int?>("TargetUserId")
                        .HasColumnType("INTEGER");

                    b.Property<string>("TargetUserName")
                        .IsRequired()
                        .HasColumnType("TEXT COLLATE NOCASE");

                    b.Property<string>("ViewName")
                        .HasColumnType("TEXT COLLATE NOCASE");

                    b.HasKey("Id");

                    b.ToTable("AuthenticationAuditLogs");
                });

            modelBuilder.Entity("PELTENOR.Data.AuditLogModels.DocumentAuditLog", b =>
                {
                    b.Property<long>("Id")
                        .ValueGeneratedOnAdd()
                        .HasColumnType("INTEGER");

                    // DocumentAuditLog strings are plain TEXT without NOCASE, matching the columns
                    // in Initial that declare no type.
                    b.Property<string>("ActorUserName")
                        .IsRequired()
                        .HasColumnType("TEXT");

                    b.Property<string>("Application")
                        .IsRequired()
                        .HasColumnType("TEXT");

                    b.Property<string>("ApplicationPath")
                        .HasColumnType("TEXT");

                    // Guids are stored as TEXT in SQLite.
                    b.Property<Guid>("ChangeId")
                        .HasColumnType("TEXT");

                    b.Property<string>("ChangeType")
                        .IsRequired()
                        .HasColumnType("TEXT");

                    b.Property<DateTime>("CreatedAtUtc")
                        .HasColumnType("TEXT");

                    b.Property<string>("DocumentEntity")
                        .IsRequired()
                        .HasColumnType("TEXT");

                    b.Property<Guid>("DocumentId")
                        .HasColumnType("TEXT");

                    b.Property<string>("MachineName")
                        .HasColumnType("TEXT");

                    b.Property<DateTime>("OccurredAtUtc")
                        .HasColumnType("TEXT");

                    b.Property<string>("Source")
                        .IsRequired()
                        .HasColumnType("TEXT");

                    b.Property<string>("SourceDocumentName")
                        .IsRequired()
                        .HasColumnType("TEXT");

                    b.HasKey("Id");

                    b.ToTable("DocumentAuditLogs");
                });

            modelBuilder.Entity("PELTENOR.Data.AuditLogModels.DocumentRunAuditLog", b =>
                {
                    b.Property<long>("Id")
                        .ValueGeneratedOnAdd()
                        .HasColumnType("INTEGER");

                    b.Property<string>("ActorUserName")
                        .IsRequired()
                        .HasColumnType("TEXT COLLATE NOCASE");

                    b.Property<string>("Application")
                        .IsRequired()
                        .HasColumnType("TEXT COLLATE NOCASE");

                    b.Property<string>("ApplicationPath")
                        .HasColumnType("TEXT COLLATE NOCASE");

                    b.Property<DateTime>("CreatedAtUtc")
                        .HasColumnType("TEXT");

                    b.Property<Guid>("DocumentId")
                        .HasColumnType("TEXT");

                    b.Property<string>("MachineName")
                        .HasColumnType("TEXT COLLATE NOCASE");

                    b.Property<DateTime>("OccurredAtUtc")
                        .HasColumnType("TEXT");

                    b.Property<string>("OutputDocumentFileHash")
                        .HasColumnType("TEXT COLLATE NOCASE");

                    b.Property<string>("OutputDocumentPath")
                        .HasColumnType("TEXT COLLATE NOCASE");

                    // RunId is the only nullable Guid in the model.
                    b.Property<Guid?>("RunId")
                        .HasColumnType("TEXT");

                    b.Property<string>("Source")
                        .IsRequired()
                        .HasColumnType("TEXT COLLATE NOCASE");

                    b.Property<string>("SourceDocumentName")
                        .HasColumnType("TEXT COLLATE NOCASE");

                    b.Property<string>("SourceTemplatePath")
                        .HasColumnType("TEXT COLLATE NOCASE");

                    b.Property<string>("ViewName")
                        .HasColumnType("TEXT COLLATE NOCASE");

                    b.HasKey("Id");

                    b.ToTable("DocumentRunAuditLogs");
                });

            modelBuilder.Entity("PELTENOR.Data.AuditLogModels.Setting", b =>
                {
                    // The string key Name has no NOCASE collation, so lookups by setting name are
                    // case-sensitive.
                    b.Property<string>("Name")
                        .HasColumnType("TEXT");

                    b.Property<string>("Value")
                        .HasColumnType("TEXT");

                    b.HasKey("Name");

                    b.ToTable("Settings");
                });

            // UserAuditLog pairs a required FieldName with optional OldValue and NewValue, one row
            // per changed field.
            modelBuilder.Entity("PELTENOR.Data.AuditLogModels.UserAuditLog", b =>
                {
                    b.Property<long>("Id")
                        .ValueGeneratedOnAdd()
                        .HasColumnType("INTEGER");

                    b.Property<string>("ActorUserName")
                        .IsRequired()
                        .HasColumnType("TEXT COLLATE NOCASE");

                    b.Property<Guid>("ChangeId")
                        .HasColumnType("TEXT");

                    b.Property<string>("ChangeType")
                        .IsRequired()
                        .HasColumnType("TEXT COLLATE NOCASE");

                    b.Property<DateTime>("CreatedAtUtc")
                        .HasColumnType("TEXT");

                    b.Property<string>("FieldName")
                        .IsRequired()
                        .HasColumnType("TEXT COLLATE NOCASE");

                    b.Property<string>("MachineName")
                        .IsRequired()
                        .HasColumnType("TEXT COLLATE NOCASE");

                    b.Property<string>("NewValue")
                        .HasColumnType("TEXT COLLATE NOCASE");

                    b.Property<DateTime>("OccurredAtUtc")
                        .HasColumnType("TEXT");

                    b.Property<string>("OldValue")
                        .HasColumnType("TEXT COLLATE NOCASE");

                    b.Property<string>("Source")
                        .IsRequired()
                        .HasColumnType("TEXT COLLATE NOCASE");

                    b.Property<int?>("TargetUserId")
                        .HasColumnType("INTEGER");

                    // TargetUserName is required while TargetUserId above may be null.
                    b.Property<string>("TargetUserName")
                        .IsRequired()
                        .HasColumnType("TEXT COLLATE NOCASE");

                    b.HasKey("Id");

                    b.ToTable("UserAuditLogs");
                });
#pragma warning restore 612, 618
        }
    }
}
