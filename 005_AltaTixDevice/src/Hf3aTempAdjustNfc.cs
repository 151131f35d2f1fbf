/*
 * Drives the user temperature adjustment of an HF3A device over NFC. The device operations set
 * Driver.Lock.LockMonitoring, send one command object through WriteObject and, when Status comes
 * back "OK", refresh from the device. The refresh reads the whole adjustment record into the
 * single cached _TempAdjustInfo, then copies it into the base-class counts, dates, reference
 * arrays and Acquired list. Deleting one point differs: it edits the cache locally and rebuilds
 * Acquired without reading from the device. LockMonitoring is cleared in a finally block, so a
 * failed or throwing call still releases it.
 */
using AltaTix.Interfaces.Enums;
using AltaTix.Interfaces.Interface;
using System;
using System.Linq;
using System.Threading.Tasks;

namespace AltaTix.Device
{
    /// <summary>
    /// NFC-HF3A temperature adjustment class.
    /// Uses NFC protocol for communication.
    /// </summary>
    public class Hf3aTempAdjustNfc : AdjustBase
    {
        /// <summary>
        /// A single instance is created once and refilled by every read, so it also serves as the
        /// cache that AdjustAsync and DeleteAcquiredAsync consult between reads.
        /// </summary>
        private readonly HF3AAdjustInfoTemp _TempAdjustInfo;

        /// <summary>Temperature measure point type.</summary>
        public override MeasurePointType ValueType => MeasurePointType.Temp;

        public override IDevice Driver { get; set; }

        /// <summary>Characteristic of adjustment function.</summary>
        public override AdjustCharacteristic Characteristic { get; } = new()
        {
            CanAcquire = true,
            CanAdjust = true,
            HasAdjustInfo = true,
            RefMinValue = -200f,
            RefMaxValue = 600f
        };

        /// <summary>Constructor.</summary>
        public Hf3aTempAdjustNfc()
        {
            _TempAdjustInfo = new HF3AAdjustInfoTemp();
        }

        /// <summary>Read adjust info via NFC protocol.</summary>
        public override async Task ReadAdjustInfoAsync()
        {
            // The flag is set before the read and cleared in finally, so it is released even when
            // the read throws; the other device operations below use the same bracket.
            Driver.Lock.LockMonitoring = true;
            try
            {
                // Operations that already hold the flag call the internal variant directly, so the
                // flag is set and cleared only once per operation.
                await ReadAdjustInfoAsyncInternal().ConfigureAwait(false);
            }
            finally
            {
                Driver.Lock.LockMonitoring = false;
            }
        }

        /// <summary>Internal implementation of ReadAdjustInfoAsync.</summary>
        private async Task ReadAdjustInfoAsyncInternal()
        {
            // Read adjustment info
            await ReadObject(_TempAdjustInfo, Driver.Timing.MonitoringTimeout, 2).ConfigureAwait(false);

            // The record is copied to the base properties only when the read reports "OK";
            // otherwise the base properties keep their previous values.
            if (Status == "OK")
            {
                ApplyAdjustInfo();
                ApplyAcquireInfo();
            }
        }

        /// <summary>Apply adjustment info to base class.</summary>
        private void ApplyAdjustInfo()
        {
            MaxAcquireCount = _TempAdjustInfo.MaxAcquireCount;
            FactoryAdjustCount = _TempAdjustInfo.FactoryAdjustCount;
            FactoryAdjustDate = _TempAdjustInfo.FactoryAdjustDate;
            // Reference arrays are cut to the smaller of the stored count and MaxAcquireCount,
            // e.g. a count of 8 with MaxAcquireCount 5 yields the first 5 refs; AsSpan throws if
            // that length exceeds the array in the record.
            FactoryAdjustRefs = _TempAdjustInfo.FactoryAdjustRefs.AsSpan(0,
                Math.Min(_TempAdjustInfo.MaxAcquireCount, FactoryAdjustCount)).ToArray();
            UserAdjustCount = _TempAdjustInfo.UserAdjustCount;
            UserAdjustDate = _TempAdjustInfo.UserAdjustDate;
            UserAdjustRefs = _TempAdjustInfo.UserAdjustRefs.AsSpan(0,
                Math.Min(_TempAdjustInfo.MaxAcquireCount, UserAdjustCount)).ToArray();
        }

        /// <summary>Apply acquire info to base class.</summary>
        private void ApplyAcquireInfo()
        {
            // Clearing first makes repeated calls rebuild the list rather than append to it.
            Acquired.Clear();
            // A count above MaxAcquireCount is treated as invalid and is not trusted, e.g. 12 with
            // a maximum of 10 gives AcquiredCount 0 and an empty list.
            if (_TempAdjustInfo.AcquiredCount <= _TempAdjustInfo.MaxAcquireCount)
            {
                AcquiredCount = _TempAdjustInfo.AcquiredCount;
            }
            else
            {
                AcquiredCount = 0;
            }
            for (int idx = 0; idx < AcquiredCount; idx++)
            {
                // Each item is copied into a fresh AcquiredItem, so Acquired shares no objects
                // with the cached record that the next read refills.
                Acquired.Add(GetAcquiredItem(_TempAdjustInfo.Acquired[idx]));
            }
        }

        /// <summary>Copy an acquired item.</summary>
        private AcquiredItem GetAcquiredItem(AcquiredItem acquiredItem)
        {
            return new AcquiredItem
            {
                Time = acquiredItem.Time,
                Reference = acquiredItem.Reference,
                Measured = acquiredItem.Measured
            };
        }

        /// <summary>Acquire temperature point (sends ACQUIRE_USER_TEMP_DIRECT then reads).</summary>
        public override async Task AcquireAsync(float referenceValue, float measuredValue)
        {
            Driver.Lock.LockMonitoring = true;
            try
            {
                // Send acquire command
                var acquireCmd = new HF3AAcquireUserTempDirect
                {
                    AcquireDate = DateTime.Now,
                    RefValue = referenceValue
                };
                await WriteObject(acquireCmd).ConfigureAwait(false);

                // On success the full record is re-read, so AcquiredCount and Acquired include the
                // new point.
                if (Status == "OK")
                {
                    // Read all adjust info
                    await ReadAdjustInfoAsyncInternal().ConfigureAwait(false);
                }
            }
            finally
            {
                Driver.Lock.LockMonitoring = false;
            }
        }

        /// <summary>Adjust without reference (sends ADJUST_USER_TEMP then reads).</summary>
        public override async Task AdjustAsync()
        {
            Driver.Lock.LockMonitoring = true;
            try
            {
                // The decision uses the count cached by the last read; with no acquired points
                // nothing is sent and Status is left as it was.
                if (_TempAdjustInfo.AcquiredCount > 0)
                {
                    var adjustCmd = new HF3AAdjustUserTemp
                    {
                        AdjustDate = DateTime.Now,
                        DeleteAcquired = true
                    };
                    // This write uses AdjustTimeout; on "OK" the re-read brings counts, dates and
                    // the acquired list in line with the device.
                    await WriteObject(adjustCmd, AdjustTimeout).ConfigureAwait(false);

                    if (Status == "OK")
                    {
                        // Read all adjust info
                        await ReadAdjustInfoAsyncInternal().ConfigureAwait(false);
                    }
                }
            }
            finally
            {
                Driver.Lock.LockMonitoring = false;
            }
        }

        /// <summary>Adjust with reference not supported for NFC.</summary>
        public override Task AdjustAsync(float referenceValue)
        {
            // This is not an async method, so the exception is thrown at the call itself instead
            // of through the returned Task.
            throw new NotSupportedException("AdjustAsync not supported with reference value");
        }

        /// <summary>Reset adjustment (sends RESET_ADJUST_USER_TEMP then reads).</summary>
        public override async Task ResetAdjustAsync()
        {
            Driver.Lock.LockMonitoring = true;
            try
            {
                var resetCmd = new HF3AResetAdjustUserTemp
                {
                    ResetDate = DateTime.Now
                };
                // This write uses DefaultResetAdjustTimeout; on "OK" the user adjustment fields
                // are refreshed from the device.
                await WriteObject(resetCmd, DefaultResetAdjustTimeout).ConfigureAwait(false);

                if (Status == "OK")
                {
                    // Read all adjust info
                    await ReadAdjustInfoAsyncInternal().ConfigureAwait(false);
                }
            }
            finally
            {
                Driver.Lock.LockMonitoring = false;
            }
        }

        /// <summary>Delete all acquired points (sends DELETE_ACQUIRED_USER_TEMP with 255 then reads).</summary>
        public override async Task DeleteAcquiredAsync()
        {
            // Passes 255 as the index; the index overload sends it as the DeleteIndex byte and
            // also applies it to the cache through RemoveAcquired.
            await DeleteAcquiredAsync(255).ConfigureAwait(false);
        }

        /// <summary>Delete acquired point at specific index (sends DELETE_ACQUIRED_USER_TEMP with index then reads).</summary>
        public override async Task DeleteAcquiredAsync(int index)
        {
            Driver.Lock.LockMonitoring = true;
            try
            {
                // (byte)index keeps only the low eight bits in an unchecked context, so only 0 to
                // 255 reach the device unchanged.
                var deleteCmd = new HF3ADeleteAcquiredUserTemp
                {
                    DeleteIndex = (byte)index
                };
                await WriteObject(deleteCmd).ConfigureAwait(false);

                if (Status == "OK")
                {
                    // Acquired count is not updated.
                    // Need to update AcquiredCount manually.
                    _TempAdjustInfo.RemoveAcquired(index);
                    // Rebuilds Acquired from the edited cache, which also reapplies the
                    // MaxAcquireCount check.
                    ApplyAcquireInfo();
                }
            }
            finally
            {
                Driver.Lock.LockMonitoring = false;
            }
        }
    }
}
