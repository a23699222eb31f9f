/*
 * Describes the whole database model of QWDbContext as EF Core's migration tooling last saw it.
 * That model is four entity types with their columns, keys, one index and one relationship, in
 * SQLite store types (TEXT, INTEGER, TEXT COLLATE NOCASE). When a migration is added, the tooling
 * compares the current model with the one built here, scaffolds only the difference and then
 * rewrites this file. Entity types are named by strings, so the snapshot keeps compiling when the
 * model classes change. A hand edit here changes what the next migration assumes already exists in
 * the database.
 */
using System;
using Microsoft.EntityFrameworkCore;
using Microsoft.EntityFrameworkCore.Infrastructure;
using Microsoft.EntityFrameworkCore.Storage.ValueConversion;
using PELTENOR.Data;

namespace PELTENOR.Data.Migrations.Shared
{
    [DbContext(typeof(QWDbContext))]
    partial class QWDbContextModelSnapshot : ModelSnapshot
    {
        /// <summary>
        /// EF calls this to get the snapshot's model. Any property, key or relationship left out
        /// here is one the next migration will try to add again.
        /// </summary>
        protected override void BuildModel(ModelBuilder modelBuilder)
        {
#pragma warning disable 612, 618
            modelBuilder
                .HasAnnotation("ProductVersion", "3.1.32");

            modelBuilder.Entity("PELTENOR.Data.Models.NotificationEmailRuleOptions", b =>
                {
                    // The string key gets no generated value, so each rule row needs its
                    // identifier set before insert, and a repeated identifier breaks the primary
                    // key.
                    b.Property<string>("RuleIdentifier")
                        .HasColumnType("TEXT");

                    // The bool columns are stored as INTEGER, 0 for false and 1 for true, since
                    // SQLite has no boolean type.
                    b.Property<bool>("AcknowledgmentEnabled")
                        .HasColumnType("INTEGER");

                    b.Property<string>("AcknowledgmentFromAddress")
                        .HasColumnType("TEXT");

                    b.Property<string>("AcknowledgmentHTMLTemplate")
                        .HasColumnType("TEXT");

                    b.Property<string>("AcknowledgmentSubject")
                        .HasColumnType("TEXT");

                    b.Property<string>("AcknowledgmentTextTemplate")
                        .HasColumnType("TEXT");

                    b.Property<string>("AcknowledgmentToAddress")
                        .HasColumnType("TEXT");

                    b.Property<bool>("Enabled")
                        .HasColumnType("INTEGER");

                    b.Property<string>("FromAddress")
                        .HasColumnType("TEXT");

                    b.Property<string>("HTMLTemplate")
                        .HasColumnType("TEXT");

                    b.Property<bool>("RequireAcknowledgment")
                        .HasColumnType("INTEGER");

                    b.Property<string>("Subject")
                        .HasColumnType("TEXT");

                    b.Property<string>("TextTemplate")
                        .HasColumnType("TEXT");

                    b.Property<string>("ToAddress")
                        .HasColumnType("TEXT");

                    b.HasKey("RuleIdentifier");

                    b.ToTable("NotificationEmailRuleOptions");
                });

            modelBuilder.Entity("PELTENOR.Data.Models.Setting", b =>
                {
                    // Name is the key, so the table holds one Value per Name, and inserting a Name
                    // that is already there fails.
                    b.Property<string>("Name")
                        .HasColumnType("TEXT");

                    b.Property<string>("Value")
                        .HasColumnType("TEXT");

                    b.HasKey("Name");

                    b.ToTable("Settings");
                });

            modelBuilder.Entity("PELTENOR.Data.Models.User", b =>
                {
                    // ValueGeneratedOnAdd leaves the integer key to the database: a new User is
                    // inserted without a UserID and gets the number SQLite assigns.
                    b.Property<int>("UserID")
                        .ValueGeneratedOnAdd()
                        .HasColumnType("INTEGER");

                    b.Property<int>("Authentications")
                        .HasColumnType("INTEGER");

                    b.Property<DateTime?>("CreatedDate")
                        .HasColumnType("TEXT");

                    // HasMaxLength(255) is kept in the model, but the column stays TEXT, which
                    // SQLite does not limit in length.
                    b.Property<string>("Domain")
                        .HasColumnType("TEXT")
                        .HasMaxLength(255);

                    b.Property<string>("Email")
                        .HasColumnType("TEXT");

                    b.Property<string>("FullName")
                        .HasColumnType("TEXT")
                        .HasMaxLength(255);

                    b.Property<bool>("IsDisabled")
                        .HasColumnType("INTEGER");

                    b.Property<bool>("IsLocked")
                        .HasColumnType("INTEGER");

                    b.Property<DateTime?>("LastLoginDate")
                        .HasColumnType("TEXT");

                    b.Property<DateTime?>("LastModifiedDate")
                        .HasColumnType("TEXT");

                    b.Property<string>("Password")
                        .HasColumnType("TEXT")
                        .HasMaxLength(255);

                    b.Property<DateTime?>("PasswordExpiryDate")
                        .HasColumnType("TEXT");

                    b.Property<string>("PasswordSalt")
                        .HasColumnType("TEXT")
                        .HasMaxLength(255);

                    b.Property<int>("Permissions")
                        .HasColumnType("INTEGER");

                    b.Property<int>("Roles")
                        .HasColumnType("INTEGER");

                    b.Property<string>("UserData")
                        .HasColumnType("TEXT");

                    // UserName is the only required property of User, so its column is NOT NULL.
                    // The other string and DateTime? columns accept null.
                    b.Property<string>("UserName")
                        .IsRequired()
                        .HasColumnType("TEXT")
                        .HasMaxLength(255);

                    b.HasKey("UserID");

                    b.ToTable("Users");
                });

            modelBuilder.Entity("PELTENOR.Data.Models.UserHistory", b =>
                {
                    // EF Core itself fills in a Guid key with ValueGeneratedOnAdd when the entity
                    // is added, and the value is stored as TEXT.
                    b.Property<Guid>("Id")
                        .ValueGeneratedOnAdd()
                        .HasColumnType("TEXT");

                    b.Property<Guid>("ChangeId")
                        .HasColumnType("TEXT");

                    // COLLATE NOCASE is part of the column type, so SQLite compares and sorts
                    // these values ignoring ASCII letter case. For example, a filter for "Update"
                    // also matches "UPDATE".
                    b.Property<string>("ChangeType")
                        .IsRequired()
                        .HasColumnType("TEXT COLLATE NOCASE");

                    b.Property<DateTime>("ChangedAt")
                        .HasColumnType("TEXT");

                    b.Property<string>("ChangedBy")
                        .IsRequired()
                        .HasColumnType("TEXT COLLATE NOCASE");

                    b.Property<string>("ChangedFieldName")
                        .IsRequired()
                        .HasColumnType("TEXT COLLATE NOCASE");

                    b.Property<string>("NewValue")
                        .HasColumnType("TEXT COLLATE NOCASE");

                    b.Property<string>("OldValue")
                        .HasColumnType("TEXT COLLATE NOCASE");

                    // UserID is nullable, so a history row may have no user. This is what lets the
                    // SetNull delete rule below keep the row.
                    b.Property<int?>("UserID")
                        .HasColumnType("INTEGER");

                    b.Property<string>("UserName")
                        .IsRequired()
                        .HasColumnType("TEXT COLLATE NOCASE");

                    b.HasKey("Id");

                    b.HasIndex("UserID");

                    b.ToTable("UserHistories");
                });

            // This second block for UserHistory carries only its relationship. Relationships come
            // after every entity type, so the User end is already defined.
            modelBuilder.Entity("PELTENOR.Data.Models.UserHistory", b =>
                {
                    // Deleting a User does not delete its history. UserID in those rows is set to
                    // null, while UserName, a required column of its own, and the change fields
                    // stay as they were.
                    b.HasOne("PELTENOR.Data.Models.User", "User")
                        .WithMany("UserHistories")
                        .HasForeignKey("UserID")
                        .OnDelete(DeleteBehavior.SetNull);
                });
#pragma warning restore 612, 618
        }
    }
}
