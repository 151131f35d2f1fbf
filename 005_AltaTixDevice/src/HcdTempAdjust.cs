/*
 * Handles temperature adjustment of a probe by reading the device's adjustment record into a
 * single record object. It copies the record's data into the base-class properties and writes
 * acquire, adjust, reset and delete commands through write adapters. Every public operation holds
 * Driver.Lock.LockMonitoring for its duration and releases it in a finally block. After any write
 * whose Status is "OK", the record is re-read, so the base properties always come from a device
 * read. The command objects are built inline, so no factories are available to override.
 */
using AltaTix.Device.RMS;
using AltaTix.Interfaces.Enums;
using AltaTix.Interfaces.Interface;
using AltaTix.Devices.Adapter;
using wDevicePortable.Driver.AcquireUser;
using wDevicePortable.Driver.AdjustInfo;
using wDevicePortable.Driver.AdjustUser;
using wDevicePortable.Driver.DeleteAcquiredUser;
using wDevicePortable.Driver.ResetAdjustUser;
using AcquiredItem = AltaTix.Interfaces.Interface.AcquiredItem;

namespace AltaTix.Device
{
    public class HcdTempAdjust : AdjustBase
    {
        /// <summary>
        /// Receive timeout for all four write adapters, including delete.
        /// </summary>
        private const int LongerTempAdjustTimeout = 1500;
        
        /// <summary>
        /// Created once in the constructor and refilled by every read, so it is never null.
        /// AdjustAsync can use it before any read, and then sees the record's initial values.
        /// </summary>
        private readonly AdjustInfoDataTemp_Probe _TempAdjustInfo;
        public override MeasurePointType ValueType => MeasurePointType.Temp;

        public override IDevice Driver { get; set; }

        public override AdjustCharacteristic Characteristic { get; } = new() {
            CanAcquire = true,
            CanAdjust = true,
            HasAdjustInfo = true,
            RefMinValue = -200,
            RefMaxValue = 600
        };

        public HcdTempAdjust() {
            _TempAdjustInfo = new AdjustInfoDataTemp_Probe();
        }

        public override async Task ReadAdjustInfoAsync() {
            // The finally block releases the monitoring lock even when the read throws.
            Driver.Lock.LockMonitoring = true;
            try {
                await ReadAdjustInfoAsyncInternal();
            } finally {
                Driver.Lock.LockMonitoring = false;
            }
        }
        
        private async Task ReadAdjustInfoAsyncInternal() {
            var tempAdjustInfo = new RmsDeviceReadOnlyAdapter<AdjustInfoDataTemp_Probe>(_TempAdjustInfo);
            
            await ReadObject(tempAdjustInfo, Driver.Timing.ReceiveTimeout1, 2);
            // Values are applied only on "OK"; after a failed read the base properties keep the
            // values from the last successful one.
            if(Status == "OK") {
                ApplyAdjustInfo();
                ApplyAcquireInfo();    
            }
        }

        private void ApplyAdjustInfo() {
            MaxAcquireCount = _TempAdjustInfo.MaxAcquireCount;
            FactoryAdjustCount = _TempAdjustInfo.FactoryAdjustCount;
            FactoryAdjustDate = _TempAdjustInfo.FactoryAdjustDate;
            // The copy is capped by MaxAcquireCount, not by a fixed 10. For example, with a
            // maximum of 8, a count of 12 copies 8 references and a count of 3 copies 3.
            FactoryAdjustRefs = _TempAdjustInfo.FactoryAdjustRefs.AsSpan(0, Math.Min(_TempAdjustInfo.MaxAcquireCount, FactoryAdjustCount)).ToArray();

            UserAdjustCount = _TempAdjustInfo.UserAdjustCount;
            UserAdjustDate = _TempAdjustInfo.UserAdjustDate;
            UserAdjustRefs = _TempAdjustInfo.UserAdjustRefs.AsSpan(0, Math.Min(_TempAdjustInfo.MaxAcquireCount, UserAdjustCount)).ToArray();
        }

        private void ApplyAcquireInfo() {
            // Clearing before rebuilding keeps the list equal to the record's current contents.
            Acquired.Clear();
            // A count larger than MaxAcquireCount yields zero items. For example, with a maximum
            // of 4, a count of 6 gives an empty list.
            AcquiredCount = _TempAdjustInfo.AcquiredCount <= _TempAdjustInfo.MaxAcquireCount ? _TempAdjustInfo.AcquiredCount : 0;
            
            for (int i = 0; i < AcquiredCount; i++) {
                Acquired.Add(GetAcquiredItem(_TempAdjustInfo.Acquired[i]));
            }
        }
        
        /// <summary>
        /// Builds a new item from the record entry's Time, Reference and Measured.
        /// </summary>
        private AcquiredItem GetAcquiredItem(AcquiredItem acquiredItem) {
            return new AcquiredItem {
                Time = acquiredItem.Time,
                Reference = acquiredItem.Reference, 
                Measured = acquiredItem.Measured
            };
        }
        
        /// <summary>
        /// Only the reference value and the current time go into the command. The follow-up read
        /// refreshes Acquired from the device.
        /// </summary>
        public override async Task AcquireAsync(float referenceValue, float measuredValue) {
            Driver.Lock.LockMonitoring = true;
            try {
                var acquireUser = new AcquireDataUserTempDirect_Probe {
                    RefValue = referenceValue,
                    AcquireDate = DateTime.Now
                };

                var adapter = new RmsDeviceWriteOnlyAdapter<AcquireDataUserTempDirect_Probe>(acquireUser) { ReceiveTimeout = LongerTempAdjustTimeout };
                await WriteObject(adapter);
                
                if(Status == "OK") {
                    await ReadAdjustInfoAsyncInternal();
                }
            } finally {
                Driver.Lock.LockMonitoring = false;
            }
        }

        public override async Task AdjustAsync() {
            Driver.Lock.LockMonitoring = true;
            try {
                // Uses the raw count from the last read. When it is zero nothing is sent and
                // Status stays unchanged.
                if (_TempAdjustInfo.AcquiredCount > 0) {
                    var adjustUser = new AdjustDataUserTemp_Probe {
                        AdjustDate = DateTime.Now,
                        DeleteAcquired = true
                    };

                    var adapter = new RmsDeviceWriteOnlyAdapter<AdjustDataUserTemp_Probe>(adjustUser) {
                        ReceiveTimeout = LongerTempAdjustTimeout };
                    await WriteObject(adapter);

                    if(Status == "OK") {
                        await ReadAdjustInfoAsyncInternal();
                    }
                }
            } finally {
                Driver.Lock.LockMonitoring = false;
            }
        }

        /// <summary>
        /// Only the parameterless overload is supported.
        /// </summary>
        public override Task AdjustAsync(float referenceValue) {
            throw new NotSupportedException("AdjustAsync not supported with reference value");
        }

        public override async Task ResetAdjustAsync() {
            Driver.Lock.LockMonitoring = true;
            try {
                // After a successful reset, the re-read loads the device's factory and user data
                // into the base properties.
                var resetAdjustUser = new ResetAdjustDataUserTemp_Probe {
                    ResetDate = DateTime.Now
                };

                var adapter = new RmsDeviceWriteOnlyAdapter<ResetAdjustDataUserTemp_Probe>(resetAdjustUser) {
                    ReceiveTimeout = LongerTempAdjustTimeout };
                await WriteObject(adapter);

                if(Status == "OK") {
                    await ReadAdjustInfoAsyncInternal();
                }
            } finally {
                Driver.Lock.LockMonitoring = false;
            }
        }

        public override async Task DeleteAcquiredAsync() {
            // Passes 0xFF as the index. Here it takes the same path as any other index.
            await DeleteAcquiredAsync(0xFF);
        }

        public override async Task DeleteAcquiredAsync(int index) {
            Driver.Lock.LockMonitoring = true;
            try {
                var deleteAcquiredUser = new DeleteAcquiredDataUserTemp_Probe {
                    DeleteIndex = (byte)index
                };

                var adapter = new RmsDeviceWriteOnlyAdapter<DeleteAcquiredDataUserTemp_Probe>(deleteAcquiredUser) {
                    ReceiveTimeout = LongerTempAdjustTimeout };
                await WriteObject(adapter);
                
                if(Status == "OK") {
                    // Every successful delete, including 0xFF, re-reads the whole record instead
                    // of editing local state.
                    await ReadAdjustInfoAsyncInternal();
                }
            } finally {
                Driver.Lock.LockMonitoring = false;
            }
        }
    }
}
