/*
 * Reads a probe's humidity adjustment record and copies its counts, dates, reference arrays and
 * acquired points into the base-class properties. It also sends acquire, adjust, reset and delete
 * commands. Each public operation sets Driver.Lock.LockMonitoring to true for its whole run and
 * clears it in a finally block. After a write whose Status is "OK", the record is read again so
 * the base properties follow the device. The record object is created by ReadAdjustInfoAsync, so
 * that call has to come first: AdjustAsync and DeleteAcquiredAsync dereference it.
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
    public class HcdHumiAdjust : AdjustBase
    {
        /// <summary>
        /// Receive timeout that replaces the adapter default for acquire, adjust and reset; delete
        /// keeps the adapter's default.
        /// </summary>
        private const int LongerAdjustTimeout = 2000;
        
        /// <summary>
        /// Null until ReadAdjustInfoAsync runs. After that, the re-reads that follow each command
        /// reuse this same instance.
        /// </summary>
        private AdjustInfoDataHumi_Probe _HumiAdjustInfo;
        
        public override MeasurePointType ValueType => MeasurePointType.Humi;

        public override IDevice Driver { get; set; }

        public override async Task ReadAdjustInfoAsync() {
            // Builds a fresh record through the virtual factory, so a subclass such as
            // Hf3aHumiAdjust can supply a derived record type.
            InitAdjustInfo();
            // The finally block clears the flag even when the read throws, so monitoring is never
            // left locked.
            Driver.Lock.LockMonitoring = true;
            try {
                await ReadAdjustInfoAsyncInternal();
            } finally {
                Driver.Lock.LockMonitoring = false;
            }
        }

        private void InitAdjustInfo() {
            _HumiAdjustInfo = CreateHumiAdjustInfo();
        }

        private async Task ReadAdjustInfoAsyncInternal() {
            var humiAdjustInfo = new RmsDeviceReadOnlyAdapter<AdjustInfoDataHumi_Probe>(_HumiAdjustInfo);
            
            await ReadObject(humiAdjustInfo, Driver.Timing.ReceiveTimeout1, 2);
            // Values are applied only on "OK"; after a failed read the base properties keep
            // whatever the previous read set.
            if(Status == "OK") {
                ApplyAdjustInfo();
                ApplyAcquireInfo();    
            }
        }
        
        private void ApplyAdjustInfo() {
            MaxAcquireCount = _HumiAdjustInfo.MaxAcquireCount;
            FactoryAdjustCount = _HumiAdjustInfo.FactoryAdjustCount;
            FactoryAdjustDate = _HumiAdjustInfo.FactoryAdjustDate;
            // Copies at most 10 references. For example, a count of 3 copies 3 entries, a count of
            // 15 copies 10, and a count of 0 gives an empty array.
            FactoryAdjustRefs = _HumiAdjustInfo.FactoryAdjustRefs.AsSpan(0, Math.Min(10, FactoryAdjustCount)).ToArray();

            UserAdjustCount = _HumiAdjustInfo.UserAdjustCount;
            UserAdjustDate = _HumiAdjustInfo.UserAdjustDate;
            UserAdjustRefs = _HumiAdjustInfo.UserAdjustRefs.AsSpan(0, Math.Min(10, UserAdjustCount)).ToArray();
        }

        private void ApplyAcquireInfo() {
            // Clearing first keeps the list an exact mirror of the record instead of appending to
            // an earlier read.
            Acquired.Clear();
            // A count above MaxAcquireCount is treated as zero. For example, with a maximum of 5,
            // a count of 7 yields an empty list and a count of 3 yields three items.
            AcquiredCount = _HumiAdjustInfo.AcquiredCount <= _HumiAdjustInfo.MaxAcquireCount ? _HumiAdjustInfo.AcquiredCount : 0;
            
            for (int i = 0; i < AcquiredCount; i++) {
                Acquired.Add(GetAcquiredItem(_HumiAdjustInfo.Acquired[i]));
            }
        }
        
        /// <summary>
        /// Builds a new item from the record entry's Time, Reference and Measured.
        /// </summary>
        private static AcquiredItem GetAcquiredItem(AcquiredItem acquiredItem) {
            return new AcquiredItem {
                Time = acquiredItem.Time,
                Reference = acquiredItem.Reference,
                Measured = acquiredItem.Measured
            };
        }
        
        /// <summary>
        /// Only the reference value and the current time are written. The re-read afterwards
        /// rebuilds Acquired from the device's record.
        /// </summary>
        public override async Task AcquireAsync(float referenceValue, float measuredValue) {

            Driver.Lock.LockMonitoring = true;
            try {

                var acquireUser = CreateAcquireDataUser();

                acquireUser.RefValue = referenceValue;
                acquireUser.AcquireDate = DateTime.Now;

                var adapter = new RmsDeviceWriteOnlyAdapter<AcquireDataUserHumiDirect_Probe>(acquireUser) { ReceiveTimeout = LongerAdjustTimeout };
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

                // Checks the raw count from the last read, not the clamped AcquiredCount. When it
                // is zero nothing is written, and Status is left as it was.
                if (_HumiAdjustInfo.AcquiredCount > 0) {
                    var adjustUser = CreateAdjustDataUser();
                    adjustUser.AdjustDate = DateTime.Now;
                    // Sets the record's DeleteAcquired flag. The re-read after "OK" then rebuilds
                    // Acquired from whatever the device reports.
                    adjustUser.DeleteAcquired = true;

                    var adapter = new RmsDeviceWriteOnlyAdapter<AdjustDataUserHumi_Probe>(adjustUser) { ReceiveTimeout = LongerAdjustTimeout };
                    await WriteObject(adapter);
                    
                    if(Status == "OK") {
                        await ReadAdjustInfoAsyncInternal();
                    }    
                }
            }  finally {
                Driver.Lock.LockMonitoring = false;
            }
        }

        /// <summary>
        /// Only the parameterless overload is supported for this probe.
        /// </summary>
        public override Task AdjustAsync(float referenceValue) {
            throw new NotSupportedException("AdjustAsync not supported with reference value");
        }

        public override async Task ResetAdjustAsync() {
            Driver.Lock.LockMonitoring = true;
            try {
                var resetAdjustUser = CreateResetAdjustDataUser();
                resetAdjustUser.ResetDate = DateTime.Now;

                var adapter = new RmsDeviceWriteOnlyAdapter<ResetAdjustDataUserHumi_Probe>(resetAdjustUser) { ReceiveTimeout = LongerAdjustTimeout };
                await WriteObject(adapter);

                if(Status == "OK") {
                    await ReadAdjustInfoAsyncInternal();
                }
            } finally {
                Driver.Lock.LockMonitoring = false;
            }
        }

        public override async Task DeleteAcquiredAsync() {
            // Passes 0xFF, which the indexed overload handles as its clear-all case.
            await DeleteAcquiredAsync(0xFF);
        }

        public override async Task DeleteAcquiredAsync(int index) {
            Driver.Lock.LockMonitoring = true;
            try {
                var deleteAcquiredUser = CreateDeleteAcquiredDataUser();

                // In the default unchecked context the cast keeps the low 8 bits. For example, 256
                // is sent as 0 and 511 is sent as 255.
                deleteAcquiredUser.DeleteIndex = (byte)index;
                
                await WriteObject(new RmsDeviceWriteOnlyAdapter<DeleteAcquiredDataUserHumi_Probe>(deleteAcquiredUser));
                if(Status == "OK") {
                    // The test uses the int index rather than the byte that was sent. On 0xFF the
                    // local count is zeroed and the list rebuilt empty without a device read; any
                    // other index triggers a full re-read.
                    if (index == 0xFF) {
                        _HumiAdjustInfo.AcquiredCount = 0;
                        ApplyAcquireInfo();
                    } else {
                        await ReadAdjustInfoAsyncInternal();
                    }
                }
            } finally {
                Driver.Lock.LockMonitoring = false;
            }
        }
        
        /// <summary>
        /// The factories are virtual so subclasses can swap record and command types. The reset
        /// factory is private static and cannot be overridden.
        /// </summary>
        protected virtual AdjustInfoDataHumi_Probe CreateHumiAdjustInfo() => new AdjustInfoDataHumi_Probe();
        protected virtual AcquireDataUserHumiDirect_Probe CreateAcquireDataUser() => new AcquireDataUserHumiDirect_Probe();
        protected virtual AdjustDataUserHumi_Probe CreateAdjustDataUser() => new AdjustDataUserHumi_Probe();
        private static ResetAdjustDataUserHumi_Probe CreateResetAdjustDataUser() => new ResetAdjustDataUserHumi_Probe();
        protected virtual DeleteAcquiredDataUserHumi_Probe CreateDeleteAcquiredDataUser() => new DeleteAcquiredDataUserHumi_Probe();

        /// <summary>
        /// The reference range is 0 to 100.
        /// </summary>
        public override AdjustCharacteristic Characteristic { get; } = new AdjustCharacteristic {
            CanAcquire = true,
            CanAdjust = true,
            HasAdjustInfo = true,
            RefMinValue = 0,
            RefMaxValue = 100,
        };
    }
}
