/*
 * Reads a device's response one byte at a time into a memory stream until the port stops
 * delivering data. ReadDataAsync shortens both receive timeouts on the driver's port to 100 ms and
 * runs the byte loop. It restores the saved timeouts in a finally block, whether the loop ends
 * normally or throws. The loop ends on an empty read, on a TimeoutException, or on any exception
 * whose message mentions a timeout. Other errors are logged and rethrown wrapped in an
 * ApplicationException, and progress goes to the caller as completed blocks against the expected
 * entry count.
 */
using AltaTix.Device;
using AltaTix.Interfaces.Interface;
using Microsoft.Extensions.Logging;
using System;
using System.IO;
using System.Net.Sockets;
using System.Threading;
using System.Threading.Tasks;

namespace AltaTix.Device
{
    /// <summary>
    /// Handles byte-by-byte reading of device data with timeout management
    /// </summary>
    internal class DeviceDataReader
    {
        /// <summary>
        /// Port owner whose PortDriver receive timeouts are changed for the duration of a read and
        /// then put back.
        /// </summary>
        private readonly HL1Base _Driver;
        /// <summary>
        /// Bytes per entry; turns the stream length into a block count for progress and gives the
        /// expected byte total in the completion log.
        /// </summary>
        private readonly int _BlockSize;
        private readonly ILogger? _Logger;

        public DeviceDataReader(HL1Base driver, int blockSize, ILogger? logger = null)
        {
            _Driver = driver;
            _BlockSize = blockSize;
            _Logger = logger;
        }

        /// <summary>
        /// Reads device data byte-by-byte with configurable progress reporting
        /// </summary>
        /// <param name="expectedEntryCount">Expected number of data entries</param>
        /// <param name="progressCallback">Callback for progress reporting (current, target)</param>
        /// <returns>MemoryStream containing the read data</returns> 
        public async Task<MemoryStream> ReadDataAsync(int expectedEntryCount, Action<int, int> progressCallback)
        {
            // Handed to the caller only on success; when an exception is wrapped and rethrown,
            // this stream is not returned.
            var memStream = new MemoryStream();
            int totalBytesRead = 0;

            try
            {
                _Logger?.LogInformation("Starting byte-by-byte data read. Expected entries: {ExpectedEntryCount}", expectedEntryCount);

                // Configure timeout for byte-by-byte reading
                SetupTimeouts(out var originalTimeout1, out var originalTimeout2);

                // Perform the actual reading
                try
                {
                    // The expected entry count only sets the progress target and the logged
                    // expectation; the loop keeps reading past it until the port goes quiet.
                    totalBytesRead = await ReadBytesFromDeviceAsync(memStream,  expectedEntryCount, progressCallback);
                }
                finally
                {
                    // Restore original timeouts
                    RestoreTimeouts(originalTimeout1, originalTimeout2);
                }

                // Expected bytes is entries times block size, for example 100 entries of 32 bytes
                // gives 3200; a mismatch is only logged and not treated as an error.
                _Logger?.LogInformation("Data read completed. Total bytes read: {TotalBytesRead}, Expected: {ExpectedBytes}", 
                    totalBytesRead, expectedEntryCount * _BlockSize);
            }
            catch (Exception ex)
            {
                _Logger?.LogError(ex, "Error reading data byte by byte after {BytesRead} bytes: {Message}", totalBytesRead, ex.Message);
                // Failures from the read loop arrive here after the inner finally has already
                // restored the timeouts, and the caller receives them with the original exception
                // as the inner exception.
                throw new ApplicationException($"Error reading data byte by byte: {ex.Message}", ex);
            }

            // Rewound so the caller reads from the first byte instead of from the end where
            // writing stopped.
            memStream.Position = 0;
            return memStream;
        }
        
        /// <summary>
        /// Both original values go out to the caller so RestoreTimeouts can put them back; calling
        /// this without a later restore leaves the port on 100 ms timeouts.
        /// </summary>
        private void SetupTimeouts(out int originalTimeout1, out int originalTimeout2)
        {
            // Store original timeouts
            originalTimeout1 = _Driver.PortDriver.ReceiveTimeout1;
            originalTimeout2 = _Driver.PortDriver.ReceiveTimeout2;
            
            // Set shorter timeouts for byte-by-byte reading
            _Driver.PortDriver.ReceiveTimeout1 = 100; // 100ms timeout for any data
            _Driver.PortDriver.ReceiveTimeout2 = 100; // 100ms timeout after data received
            
            _Logger?.LogDebug("Timeouts configured for byte-by-byte reading (100ms)");
        }

        private async Task<int> ReadBytesFromDeviceAsync(MemoryStream memStream, int expectedEntryCount, Action<int, int> progressCallback)
        {
            int totalBytesRead = 0;
            
            // Only the break statements below end the loop; there is no byte or entry limit.
            while (true)
            {
                try
                {
                    // Read one byte at a time
                    var singleByteStream = await _Driver.PortDriver.ReadAsync(1);
                    
                    if (singleByteStream.Length > 0)
                    {
                        totalBytesRead++;
                        await singleByteStream.CopyToAsync(memStream);
                        
                        // Report progress in blocks every 64 bytes
                        if (memStream.Length % 64 == 0)
                        {
                            // Progress fires when the length is a multiple of 64 and reports whole
                            // blocks so far by integer division: with 32-byte blocks, 128 bytes
                            // reports block 4; with 48-byte blocks, 64 bytes reports block 1.
                            long currentBlock = memStream.Length / _BlockSize;
                            progressCallback((int)currentBlock, expectedEntryCount);
                        }
                    }
                    else
                    {
                        _Logger?.LogDebug("No more data available, ending read loop");
                        // An empty result ends the read the same way a timeout does.
                        break; // No more data, exit loop
                    }
                }
                catch (TimeoutException)
                {
                    _Logger?.LogDebug("Timeout occurred after reading {TotalBytesRead} bytes", totalBytesRead);
                    // Once the device stops sending, the 100 ms wait expires, so a timeout here
                    // marks the end of the transfer rather than a failure.
                    break; // Timeout is the normal exit condition for byte-by-byte reading
                }
                catch (Exception ex) when (ex.Message.Contains("timeout", StringComparison.OrdinalIgnoreCase))
                {
                    // Catches timeouts reported as other exception types by matching the message
                    // text case-insensitively; any other exception leaves the loop and propagates
                    // to ReadDataAsync.
                    _Logger?.LogDebug("Timeout exception after reading {TotalBytesRead} bytes", totalBytesRead);
                    break;
                }
            }
            
            // Counts non-empty reads, which equals the bytes appended when each read yields
            // exactly one byte.
            return totalBytesRead;
        }

        private  void RestoreTimeouts(int originalTimeout1, int originalTimeout2)
        {
            try
            {
                if (_Driver?.PortDriver != null)
                {                    
                    _Driver.PortDriver.ReceiveTimeout1 = originalTimeout1;
                    _Driver.PortDriver.ReceiveTimeout2 = originalTimeout2;
                }
                _Logger?.LogDebug("Original timeouts restored");
            }
            catch (Exception ex)
            {
                // A failed restore is logged and swallowed so it cannot replace the read result or
                // an exception already propagating through the finally in ReadDataAsync.
                _Logger?.LogWarning(ex, "Failed to restore original timeouts: {Message}", ex.Message);
            }
        }
    }
}
