/*
 * Creates the first SQLite schema of seven separate tables, and Down drops them again. Every table
 * except LoggValues gets an auto-incrementing integer ID as its primary key; LoggValues is keyed
 * by the pair of FileId and TimeStamp. Every column is declared not-null, so saving an entity with
 * a null string fails at the database. The schema declares no foreign keys, so neither the create
 * order nor the drop order depends on the other tables.
 */
using System;
using Microsoft.EntityFrameworkCore.Migrations;

#nullable disable

namespace AltaTix.Model.Tables.Migrations
{
    /// <inheritdoc />
    public partial class InitialCreate : Migration
    {
        /// <inheritdoc />
        protected override void Up(MigrationBuilder migrationBuilder)
        {
            // A row holds a sensor's Value and a Reference value with negative and positive
            // tolerances, and the boolean Result; as everywhere in this schema, booleans are
            // stored as INTEGER 0 or 1, DateTime as TEXT and float as REAL.
            migrationBuilder.CreateTable(
                name: "Calibrations",
                columns: table => new
                {
                    ID = table.Column<int>(type: "INTEGER", nullable: false)
                        .Annotation("Sqlite:Autoincrement", true),
                    Date = table.Column<DateTime>(type: "TEXT", nullable: false),
                    ReferenceInfo = table.Column<string>(type: "TEXT", nullable: false),
                    Environment = table.Column<string>(type: "TEXT", nullable: false),
                    Comment = table.Column<string>(type: "TEXT", nullable: false),
                    SensorSerial = table.Column<int>(type: "INTEGER", nullable: false),
                    SensorTyp = table.Column<int>(type: "INTEGER", nullable: false),
                    Value = table.Column<float>(type: "REAL", nullable: false),
                    ReferenceSerial = table.Column<int>(type: "INTEGER", nullable: false),
                    Reference = table.Column<float>(type: "REAL", nullable: false),
                    NegTolerance = table.Column<float>(type: "REAL", nullable: false),
                    PosTolerance = table.Column<float>(type: "REAL", nullable: false),
                    ToleranceMode = table.Column<int>(type: "INTEGER", nullable: false),
                    CalibrationTyp = table.Column<int>(type: "INTEGER", nullable: false),
                    Result = table.Column<bool>(type: "INTEGER", nullable: false)
                },
                constraints: table =>
                {
                    // An ID with the Sqlite:Autoincrement annotation becomes INTEGER PRIMARY KEY
                    // AUTOINCREMENT, so SQLite never reuses the ID of a deleted row; the other ID
                    // keys here work the same way.
                    table.PrimaryKey("PK_Calibrations", x => x.ID);
                });

            // LastSelected and LastUpdate are TEXT columns, so any comparison or ordering on them
            // in SQL works on their text form.
            migrationBuilder.CreateTable(
                name: "Dashboards",
                columns: table => new
                {
                    ID = table.Column<int>(type: "INTEGER", nullable: false)
                        .Annotation("Sqlite:Autoincrement", true),
                    Name = table.Column<string>(type: "TEXT", nullable: false),
                    Settings = table.Column<string>(type: "TEXT", nullable: false),
                    Deleted = table.Column<bool>(type: "INTEGER", nullable: false),
                    LastSelected = table.Column<DateTime>(type: "TEXT", nullable: false),
                    LastUpdate = table.Column<DateTime>(type: "TEXT", nullable: false)
                },
                constraints: table =>
                {
                    table.PrimaryKey("PK_Dashboards", x => x.ID);
                });

            // Serial is a plain column with no unique index, so the schema itself allows two
            // device rows with the same Serial; Properties, PortTypes and FactoryData are kept as
            // text.
            migrationBuilder.CreateTable(
                name: "Devices",
                columns: table => new
                {
                    ID = table.Column<int>(type: "INTEGER", nullable: false)
                        .Annotation("Sqlite:Autoincrement", true),
                    Serial = table.Column<int>(type: "INTEGER", nullable: false),
                    Name = table.Column<string>(type: "TEXT", nullable: false),
                    Address = table.Column<string>(type: "TEXT", nullable: false),
                    FirmwareId = table.Column<int>(type: "INTEGER", nullable: false),
                    FirmwareVersion = table.Column<int>(type: "INTEGER", nullable: false),
                    Version = table.Column<int>(type: "INTEGER", nullable: false),
                    Properties = table.Column<string>(type: "TEXT", nullable: false),
                    PortTypes = table.Column<string>(type: "TEXT", nullable: false),
                    LastUpdate = table.Column<DateTime>(type: "TEXT", nullable: false),
                    FactoryData = table.Column<string>(type: "TEXT", nullable: false)
                },
                constraints: table =>
                {
                    table.PrimaryKey("PK_Devices", x => x.ID);
                });

            // A row carries a device Serial, a Parameter, a FromTime to ToTime range, its
            // CreateTime, and an alarm band from AlarmLow to AlarmHigh that AlarmEnable switches
            // on or off.
            migrationBuilder.CreateTable(
                name: "LoggFiles",
                columns: table => new
                {
                    ID = table.Column<int>(type: "INTEGER", nullable: false)
                        .Annotation("Sqlite:Autoincrement", true),
                    Name = table.Column<string>(type: "TEXT", nullable: false),
                    Serial = table.Column<int>(type: "INTEGER", nullable: false),
                    Parameter = table.Column<int>(type: "INTEGER", nullable: false),
                    FromTime = table.Column<DateTime>(type: "TEXT", nullable: false),
                    ToTime = table.Column<DateTime>(type: "TEXT", nullable: false),
                    CreateTime = table.Column<DateTime>(type: "TEXT", nullable: false),
                    AlarmEnable = table.Column<bool>(type: "INTEGER", nullable: false),
                    AlarmLow = table.Column<float>(type: "REAL", nullable: false),
                    AlarmHigh = table.Column<float>(type: "REAL", nullable: false)
                },
                constraints: table =>
                {
                    table.PrimaryKey("PK_LoggFiles", x => x.ID);
                });

            // LoggValues has no ID column of its own; a row is one Value at one TimeStamp under
            // the number in FileId.
            migrationBuilder.CreateTable(
                name: "LoggValues",
                columns: table => new
                {
                    FileId = table.Column<int>(type: "INTEGER", nullable: false),
                    TimeStamp = table.Column<DateTime>(type: "TEXT", nullable: false),
                    Value = table.Column<float>(type: "REAL", nullable: false)
                },
                constraints: table =>
                {
                    // The composite key allows one value per FileId and TimeStamp: a second value
                    // for file 3 at the same time stamp breaks the key, while the same time stamp
                    // under file 4 is accepted. No foreign key ties FileId to LoggFiles.ID, so the
                    // database neither checks it nor removes values together with their file.
                    table.PrimaryKey("PK_LoggValues", x => new { x.FileId, x.TimeStamp });
                });

            // A template per FirmwareId and Version, with Properties, PortTypes, DeviceType and
            // HiddenCategoriesProperties as text; no unique index prevents two templates with the
            // same FirmwareId and Version.
            migrationBuilder.CreateTable(
                name: "PropertyTemplates",
                columns: table => new
                {
                    ID = table.Column<int>(type: "INTEGER", nullable: false)
                        .Annotation("Sqlite:Autoincrement", true),
                    FirmwareId = table.Column<int>(type: "INTEGER", nullable: false),
                    Version = table.Column<int>(type: "INTEGER", nullable: false),
                    Name = table.Column<string>(type: "TEXT", nullable: false),
                    Properties = table.Column<string>(type: "TEXT", nullable: false),
                    PortTypes = table.Column<string>(type: "TEXT", nullable: false),
                    DeviceType = table.Column<string>(type: "TEXT", nullable: false),
                    HiddenCategoriesProperties = table.Column<string>(type: "TEXT", nullable: false)
                },
                constraints: table =>
                {
                    table.PrimaryKey("PK_PropertyTemplates", x => x.ID);
                });

            // Settings has only its ID and the single text column SettingsData.
            migrationBuilder.CreateTable(
                name: "Settings",
                columns: table => new
                {
                    ID = table.Column<int>(type: "INTEGER", nullable: false)
                        .Annotation("Sqlite:Autoincrement", true),
                    SettingsData = table.Column<string>(type: "TEXT", nullable: false)
                },
                constraints: table =>
                {
                    table.PrimaryKey("PK_Settings", x => x.ID);
                });
        }

        /// <inheritdoc />
        protected override void Down(MigrationBuilder migrationBuilder)
        {
            // Down drops all seven tables and with them all their data; because no foreign keys
            // link the tables, the drop order has no effect.
            migrationBuilder.DropTable(
                name: "Calibrations");

            migrationBuilder.DropTable(
                name: "Dashboards");

            migrationBuilder.DropTable(
                name: "Devices");

            migrationBuilder.DropTable(
                name: "LoggFiles");

            migrationBuilder.DropTable(
                name: "LoggValues");

            migrationBuilder.DropTable(
                name: "PropertyTemplates");

            migrationBuilder.DropTable(
                name: "Settings");
        }
    }
}
