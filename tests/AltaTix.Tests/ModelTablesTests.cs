/*
 * Checks the model context on a new SQLite file in the temp folder, made per test and migrated in
 * the constructor. Each Context call opens a fresh context on that file, so data written in one
 * block and read in another must have reached the database. Tests cover device add-or-update
 * across contexts, the lookup helpers for calibrations, templates, dashboards and settings, and
 * log files with their values.
 */
using AltaTix.Model.Tables;
using Microsoft.EntityFrameworkCore;
using DeviceRow = AltaTix.Model.Tables.Device;

namespace AltaTix.Tests;

/// <summary>The data model on a new SQLite file whose schema comes from the shipped migration.</summary>
public class ModelTablesTests : IDisposable
{
    /// <summary>
    /// A GUID in the name gives each test instance its own file.
    /// </summary>
    private readonly string _File = Path.Combine(Path.GetTempPath(), $"altatix-{Guid.NewGuid()}.sqlite");

    public ModelTablesTests()
    {
        using var context = Context();
        context.Database.Migrate();
    }

    public void Dispose()
    {
        // Pooled connections keep the file open; clearing them lets File.Delete remove it.
        Microsoft.Data.Sqlite.SqliteConnection.ClearAllPools();
        File.Delete(_File);
    }

    private HsContext Context() => new(new DbContextOptionsBuilder<HsContext>().UseSqlite($"Data Source={_File}").Options);

    [Fact]
    public async Task Devices_InsertedUpdatedFoundAndAttached()
    {
        var identify = new AltaTix.Device.DeviceIdentify { Name = "HC2A", Serial = 123456, FirmwareId = 30, FirmwareVersion = 0x0102, Version = 1, Address = "127.0.0.1:13000" };
        var device = new DeviceRow();
        device.ApplyData(identify, "USB", "factory");
        using (var context = Context())
        {
            // The first AddUpdateAsync inserts, returns 1 and sets the ID; the second updates that
            // row, so the count stays 1.
            Assert.Equal(1, await context.AddUpdateAsync(device));
            Assert.NotEqual(0, device.ID);
            device.Name = "HC2A room 2";
            await context.AddUpdateAsync(device);
            Assert.Equal(1, await context.Devices.CountAsync());
        }

        using (var other = Context())
        {
            // An entity from a disposed context, changed and passed to a new one, is updated by ID
            // rather than inserted again.
            device.Address = "USB/4660";
            Assert.Equal(1, await other.AddUpdateAsync(device));
        }

        using var third = Context();
        Assert.Equal("HC2A room 2", third.Devices.GetById(device.ID).Single().Name);
        var found = third.Devices.GetBySerial(123456).Single();
        // ApplyData stored the port type and factory data in PortTypes and FactoryData.
        Assert.Equal((device.ID, "USB/4660", "factory", "USB"), (found.ID, found.Address, found.FactoryData, found.PortTypes));
    }

    [Fact]
    public async Task CalibrationsTemplatesDashboardsAndSettings_StoredAndFound()
    {
        using (var context = Context())
        {
            await context.AddUpdateAsync(new Calibration { SensorSerial = 11, SensorTyp = 1, Value = 45.1f, Reference = 45f });
            await context.AddUpdateAsync(new Calibration { SensorSerial = 11, SensorTyp = 2, Value = 23.1f });
            await context.AddUpdateAsync(new Calibration { SensorSerial = 12, SensorTyp = 1 });
            await context.AddUpdateAsync(new PropertyTemplate { Name = "Lab", FirmwareId = 30, Version = 1, DeviceType = "HC2A", PortTypes = "USB" });
            await context.AddUpdateAsync(new PropertyTemplate { Name = "Store", FirmwareId = 30, Version = 1, PortTypes = "" });
            await context.AddUpdateAsync(new Dashboard { Name = "Main", Settings = "{\"tiles\":2}", LastSelected = new DateTime(2026, 12, 1) });
            await context.AddUpdateAsync(new Settings { SettingsData = "{\"theme\":\"dark\"}" });
        }

        using var read = Context();
        Assert.Equal(2, read.Calibrations.GetBySerial(11).Count());
        Assert.Equal(23.1f, read.Calibrations.GetBySerial(11, 2).Single().Value);
        // Serials with a type-1 calibration: 11 and 12.
        Assert.Equal([11, 12], read.Calibrations.GetSerials(1).ToList());
        Assert.Single(read.PropertyTemplates.GetByName("Lab", 30, 1, "HC2A", "USB"));
        // Lookup by name filters on port type, so the USB template isn't found for RS232.
        Assert.Empty(read.PropertyTemplates.GetByName("Lab", 30, 1, "HC2A", "RS232"));
        Assert.Equal(2, read.PropertyTemplates.GetAll(30, 1).Count());
        // A template with empty PortTypes matches RS232, and a null device type applies no device
        // filter.
        Assert.Equal(["Store"], read.PropertyTemplates.GetAll(30, 1, null, "RS232").Select(t => t.Name));
        // A given device type must match: Store, with none set, is not returned for HF5.
        Assert.Empty(read.PropertyTemplates.GetAll(30, 1, "HF5"));
        Assert.Equal("{\"tiles\":2}", read.Dashboards.Single().Settings);
        Assert.Equal("{\"theme\":\"dark\"}", read.Settings.Single().SettingsData);
    }

    [Fact]
    public async Task LogFiles_WithTheirValues_AndADuplicateValueRefused()
    {
        var start = new DateTime(2026, 12, 1, 8, 0, 0);
        int fileId;
        using (var context = Context())
        {
            var file = new LoggFile { Name = "Cold room", Serial = 123456, Parameter = 1, FromTime = start, ToTime = start.AddMinutes(2) };
            context.LoggFiles.Add(file);
            // The file is saved before its values so they have an ID to reference.
            await context.SaveChangesAsync();
            fileId = file.ID;
            context.LoggValues.AddRange(Enumerable.Range(0, 3).Select(i => new LoggValue { FileId = fileId, TimeStamp = start.AddMinutes(i), Value = 40 + i }));
            await context.SaveChangesAsync();
        }

        using (var read = Context())
        {
            Assert.Equal("Cold room", read.LoggFiles.GetById(fileId).Single().Name);
            Assert.Equal([40f, 41f, 42f], read.LoggValues.GetByFileId(fileId).OrderBy(v => v.TimeStamp).Select(v => v.Value).ToList());
        }

        using var again = Context();
        // Same file and time stamp as a stored value, so saving throws DbUpdateException.
        again.LoggValues.Add(new LoggValue { FileId = fileId, TimeStamp = start, Value = 99 });
        await Assert.ThrowsAsync<DbUpdateException>(() => again.SaveChangesAsync());
    }
}
