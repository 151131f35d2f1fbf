/*
 * Drives a data logger over an HL1 device driver: reading its status, setting its clock, starting
 * and stopping logging, clearing the log and downloading the recorded data. Every operation writes
 * its outcome into Status, and each later step runs only while Status is "OK". A download goes
 * through DownloadRetryHandler and is refused while logging is active. It reads the log settings
 * and device properties, locks the port, sends a start command, reads the entries and checks that
 * the byte count fits BlockSize. The bytes then go to the subclass's ParseStream and
 * ApplyAlarmSettings. Subclasses supply Properties, the parsing, the block size and the alarm
 * mapping, and use the protected helpers to decode fixed-width fields.
 */
namespace AltaTix.Device;

using AltaTix.Interfaces.Interface;
using AltaTix.Interfaces.Classes;
using IxlaVia.HL1;
using AltaTix.Device.Protocol;

using Microsoft.Extensions.Logging;

public abstract class AzLogging : LoggingBase
{
    /// <summary>
    /// Handed to DownloadRetryHandler together with RetryDelayMs; how attempts and the delay
    /// between them are applied is decided inside that handler.
    /// </summary>
    private const int MaxDownloadTries = 3;
    private const int RetryDelayMs = 500;
    private const string ErrorPrefix = "AzLogging Error";
    
    protected readonly ILogger<AzLogging> Logger;

    /// <summary>
    /// Init fills this with an HL1DeviceLogConfig adapter, and StartAsync, StopAsync and
    /// ReadDeviceSettingsAsync cast its ReadObject to HL1DeviceLogConfig, so assigning an adapter
    /// over another type breaks those casts.
    /// </summary>
    public IReadWriteable LogSettings { get; set; }
    /// <summary>
    /// Not set in this class; a subclass must assign it before a download, because
    /// ReadDeviceSettingsAsync reads it from the device and ApplyAlarmSettings uses it afterwards.
    /// </summary>
    public IReadWriteable Properties { get; set; }
    /// <summary>
    /// Bytes per logged entry; a download whose length is not a multiple of this is rejected.
    /// </summary>
    protected virtual int BlockSize { get; set; } = 8;
    

    public abstract void ParseStream(MemoryStream data);
    public abstract void ApplyAlarmSettings();

    public AzLogging() : this(null, null) { }
    public AzLogging(IDevice driver) : this(driver, null) { }
    public AzLogging(IDevice driver, ILogger<AzLogging> logger)
    {
        Driver = driver;
        Logger = logger;
        // Runs during construction, so LogSettings exists even when the driver and logger are
        // null.
        Init();
    }

    private void Init()
    {
        LogSettings = new IxlaViaPropertyAdapter<HL1DeviceLogConfig>(new HL1DeviceLogConfig());
    }

    public async override Task ReadStatus()
    {
        var lm_Status = new HL1DeviceStatus();
        var lm_AdapterStatus = new IxlaViaReadOnlyAdapter<HL1DeviceStatus>(lm_Status);
        // The status fields below change only when the read returns "OK"; on failure they keep
        // their previous values.
        Status = await Driver.ReadAsync(lm_AdapterStatus);
        if (Status == "OK")
        {
            // Positive when the device clock runs ahead: device 12:00:05 against local 12:00:00
            // gives +5 seconds.
            TimeDeviation = lm_Status.DeviceDateTime - DateTime.Now;
            Battery = lm_Status.BatteryStatus;
            IsLogging = lm_Status.LoggingEnabled;
        }
    }

    public async override Task SetTimeAsync()
    {
        var lm_AdapterStatus = new IxlaViaWriteOnlyAdapter<HL1DeviceTimeInfo>(new HL1DeviceTimeInfo());
        // A successful write is followed by a status read so TimeDeviation reflects the new device
        // clock.
        Status = await Driver.WriteAsync(lm_AdapterStatus);
        if (Status == "OK")
        {
            await ReadStatus();
        }
    }

    public async override Task StartAsync()
    {
        // Read-modify-write: reading first fills ReadObject with the current config, so only the
        // start time and enabled flag change and every other setting is written back as read.
        Status = await Driver.ReadAsync(LogSettings);
        if (Status == "OK")
        {
            var lm_LogSettings = (HL1DeviceLogConfig)LogSettings.ReadObject;
            lm_LogSettings.LoggingStartTime = DateTime.Now;
            lm_LogSettings.LoggingEnabled = true;
            Status = await Driver.WriteAsync(LogSettings);
            if (Status == "OK")
            {
                await ReadStatus();
            }
        }
    }

    public async override Task StopAsync()
    {
        Status = await Driver.ReadAsync(LogSettings);
        if (Status == "OK")
        {
            var lm_LogSettings = (HL1DeviceLogConfig)LogSettings.ReadObject;
            lm_LogSettings.LoggingEnabled = false;
            Status = await Driver.WriteAsync(LogSettings);
            if (Status == "OK")
            {
                await ReadStatus();
            }
        }
    }

    public async override Task DeleteAsync()
    {
        // IsLogging comes from the last ReadStatus; while it is true the clear command is not sent
        // and Status carries an error instead.
        if (IsLogging == false)
        {
            var lm_ClearLogging = new IxlaViaWriteOnlyAdapter<HL1DeviceClearLog>(new HL1DeviceClearLog());
            Status = await Driver.WriteAsync(lm_ClearLogging);
        }
        else
            Status = ErrorPrefix + ": LoggingActive";
    }

    public async override Task DownloadAsync()
    {
        var retryHandler = new DownloadRetryHandler(MaxDownloadTries, RetryDelayMs, Logger);
        
        // The lambda returns Status so the handler can judge each attempt by it;
        // DoDownloadWorkAsync catches its own exceptions, so failures reach the handler as Status
        // text, not as exceptions.
        await retryHandler.ExecuteWithRetryAsync(async () =>
        {
            await DoDownloadWorkAsync();
            return Status;
        });
        
        // Whatever the last attempt left in Status is replaced by the handler's final verdict.
        Status = retryHandler.FinalStatus;
    }

    public virtual async Task DoDownloadWorkAsync()
    {
        // Exceptions thrown by the steps, including the deliberate ones for active logging, failed
        // reads or an empty log, end up as Status "Error " plus the message, for example "Error
        // LoggfileEmpty".
        try
        {
            Logger?.LogInformation("Starting AzLogging download process");
            
            ValidateDownloadPreconditions();
            
            var settings = await ReadDeviceSettingsAsync();
            if (Status != "OK")
                return;

            await PerformDownloadWithResourceLockAsync(settings);
            
            Logger?.LogInformation("AzLogging download process completed successfully");
        }
        catch (Exception ex)
        {
            Status = "Error " + ex.Message;
            Logger?.LogError(ex, "Error in AzLogging download process: {Message}", ex.Message);
        }
    }

    private void ValidateDownloadPreconditions()
    {
        if (IsLogging == true)
            throw new ApplicationException("LoggingActive");
    }

    private async Task<HL1DeviceLogConfig> ReadDeviceSettingsAsync()
    {
        // A download needs HL1Base members (port name, lock, protocol, port driver); a null or
        // other driver type throws, and the catch in DoDownloadWorkAsync turns it into Status.
        if (Driver is not HL1Base driver)
        {
            var errorMsg = "Driver must be of type HL1Base, got " + (Driver?.GetType().Name ?? "null");
            Logger?.LogError("Invalid driver type: {Message}", errorMsg);
            throw new InvalidOperationException(errorMsg);
        }

        Status = await driver.ReadAsync(LogSettings);
        if (Status != "OK")
        {
            Logger?.LogWarning("Failed to read device log settings: {Status}", Status);
            throw new ApplicationException(Status);
        }

        // Read in the same pass as the log settings so ApplyAlarmSettings later works with the
        // device's current alarm limits.
        Status = await driver.ReadAsync(Properties);
        if (Status != "OK")
        {
            Logger?.LogWarning("Failed to read device properties: {Status}", Status);
            throw new ApplicationException(Status);
        }

        var settings = (HL1DeviceLogConfig)LogSettings.ReadObject;
        
        // Zero entries means nothing to fetch; throwing makes the attempt end with an error Status
        // rather than an empty download.
        if (settings.LoggingSize == 0)
        {
            Logger?.LogWarning("Device log file is empty (LoggingSize = 0)");
            throw new ApplicationException("LoggfileEmpty");
        }

        Logger?.LogInformation("Device settings read successfully. LoggingSize: {LoggingSize}", settings.LoggingSize);
        return settings;
    }

    private async Task PerformDownloadWithResourceLockAsync(HL1DeviceLogConfig settings)
    {
        if (Driver is not HL1Base driver)
        {
            var errorMsg = "Driver must be of type HL1Base, got " + (Driver?.GetType().Name ?? "null");
            Logger?.LogError("Invalid driver type in download operation: {Message}", errorMsg);
            throw new InvalidOperationException(errorMsg);
        }

        var portName = driver.GetPortName();
        
        // If the lock is not granted within ResourceTimeout the method returns with an error
        // Status and never touches the port; the try/finally below is entered only once the lock
        // is held, so a lock never granted is never released.
        if (!await driver.Lock.RequestResourceAsync(portName, driver.Timing.ResourceTimeout))
        {
            Status = ErrorPrefix + ": Resource lock timeout";
            Logger?.LogWarning("Failed to acquire resource lock for port {PortName}", portName);
            return;
        }

        try
        {
            Logger?.LogInformation("Acquired resource lock for port {PortName}", portName);
            
            await ExecuteDownloadOperationAsync(driver, settings, portName);
        }
        finally
        {
            // Runs even when the download throws, so the port is closed and the lock released
            // before the exception reaches the catch in DoDownloadWorkAsync.
            CleanupResourcesAsync(driver, portName);
            Logger?.LogInformation("Released resource lock for port {PortName}", portName);
        }
    }

    private async Task ExecuteDownloadOperationAsync(HL1Base driver, HL1DeviceLogConfig settings, string portName)
    {
        // The port is switched to 19200 baud, no parity, 8 data bits, 1 stop bit before the start
        // command goes out.
        ConfigurePortDriver(driver);

        await TransceiveStartCommandAsync(driver);
        // TransceiveStartCommandAsync catches its own errors and records them in Status, so this
        // check is what stops the download after a failed start command.
        if (Status != "OK")
            return;

        var downloadResult = await DownloadDataAsync(driver, settings);
        // On failure DownloadDataAsync has already set Status, so nothing is parsed.
        if (!downloadResult.IsSuccess)
            return;

        await ProcessDownloadedDataAsync(downloadResult.DataStream);
        Logger?.LogInformation("Successfully downloaded and processed {DataLength} bytes", downloadResult.DataStream.Length);
    }

    private static void ConfigurePortDriver(HL1Base driver)
    {
        driver.PortDriver.Settings = "19200,n,8,1";
        driver.PortDriver.SetConfig("19200,n,8,1");
    }

    private async Task<DownloadResult> DownloadDataAsync(HL1Base driver, HL1DeviceLogConfig settings)
    {
        // LoggingSize is passed as the number of entries; the reader decides how many bytes that
        // means.
        var dataStream = await ReadDataByteByByte(driver, settings.LoggingSize);
        
        // With BlockSize 12, 120 bytes pass as 10 entries while 118 bytes fail; a zero-length
        // stream also passes.
        var isDataValid = dataStream.Length % BlockSize == 0;
        if (!isDataValid)
        {
            Status = ErrorPrefix + ": Data Download Error";
            Logger?.LogWarning("Data integrity check failed. Expected data length to be multiple of {BlockSize}, got {ActualLength}", 
                BlockSize, dataStream.Length);
        }

        return new DownloadResult { IsSuccess = isDataValid, DataStream = dataStream };
    }

    private async Task ProcessDownloadedDataAsync(MemoryStream dataStream)
    {
        // Parsing and alarm mapping run on a thread-pool thread in this order, because
        // ApplyAlarmSettings looks up the data sets that ParseStream puts into LoggData.
        await Task.Run(() =>
        {
            ParseStream(dataStream);
            ApplyAlarmSettings();
        });
    }

    private void CleanupResourcesAsync(HL1Base driver, string portName)
    {
        try
        {
            // A failed close is only logged, so the lock release in the finally block still
            // happens.
            driver.PortDriver.Close(0);
        }
        catch (Exception ex)
        {
            Logger?.LogWarning(ex, "Error closing port driver for {PortName}: {Message}", portName, ex.Message);
        }
        finally
        {
            driver.Lock.ReleaseResource(portName);
        }
    }

    private async Task TransceiveStartCommandAsync(HL1Base driver)
    {
        var adapter = new IxlaViaWriteOnlyAdapter<HL1DeviceStartDownload>(new HL1DeviceStartDownload());

        try
        {
            // Part 0 of the adapter is selected before sending.
            adapter.SetWritePart(0);
            
            // Prüfe ob das Protocol byte-by-byte Übertragung unterstützt
            if (driver.Protocol is IProtocolByteByByte byteByByteProtocol)
            {
                await byteByByteProtocol.TransceiveByteByByteAsync(adapter);
            }
            else
            {
                // Fallback auf normale Übertragung wenn byte-by-byte nicht verfügbar
                await driver.Protocol.TransceiveAsync(adapter);
            }
        }
        catch (Exception ex)
        {
            // The exception does not propagate; the caller learns of it only through Status.
            Status = "Error during transceive: " + ex.Message;
            Logger?.LogError(ex, "Error during device communication: {Message}", ex.Message);
        }
    }

    /// <summary>
    /// Overridable so a subclass can replace how raw entries are read; progress is reported through
    /// OnUpdateProgress.
    /// </summary>
    protected virtual async Task<MemoryStream> ReadDataByteByByteInternal(HL1Base driver, int expectedEntryCount)
    {
        var dataReader = new DeviceDataReader(driver, BlockSize, Logger);
        return await dataReader.ReadDataAsync(expectedEntryCount, OnUpdateProgress);
    }

    private async Task<MemoryStream> ReadDataByteByByte(HL1Base driver, int expectedEntryCount)
    {
        return await ReadDataByteByByteInternal(driver, expectedEntryCount);
    }

    /// <summary>
    /// Reads an unsigned 16-bit big-endian value and divides it by factor: bytes 0x01 0x2C give
    /// 300, and 300 / 10 = 30.0.
    /// </summary>
    protected float ReadFloat(MemoryStream data, float factor)
    {
        var msb = data.ReadBYTE();
        var lsb = data.ReadBYTE();
        return ((msb << 8) + lsb) / factor;
    }

    protected DateTime ReadDate(MemoryStream data)
    {
        // Four big-endian bytes are reversed so BitConverter reads them on a little-endian machine
        // as whole seconds after the epoch built below; bytes 00 00 0E 10 give 3600, one hour
        // after it.
        var da = data.ReadByteArray(4);
        Array.Reverse(da);

        var loggInit = new DateTime(2000, 01, 01);
        return loggInit.AddSeconds(BitConverter.ToUInt32(da, 0));
    }

    protected float ConvertFromFahrenheit(float temp)
    {
        // 212 gives 100.0 and 98.6 gives 37.0; the result is rounded to one decimal.
        temp = (temp - 32) * 5 / 9;
        temp = (float)Math.Round(temp, 1);
        return temp;
    }

    protected float Limit(float value, float min, float max)
    {
        // Out-of-range values become NaN instead of being clamped; the bounds themselves pass, so
        // Limit(100, 0, 100) returns 100.
        if (value < min || value > max) return float.NaN;
        return value;
    }
}

/// <summary>
/// Pairs the validity flag with the stream that was read; DataStream starts as an empty stream.
/// </summary>
internal class DownloadResult
{
    public bool IsSuccess { get; set; }
    public MemoryStream DataStream { get; set; } = new MemoryStream();
}
