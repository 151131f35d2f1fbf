/*
 * Provides two humidity adjusters for the HF3A probe. The first reuses HcdHumiAdjust and changes
 * only the record type it reads. The second works without adapters: it passes its record and
 * command objects straight to ReadObject and WriteObject. Each public operation of the second
 * holds Driver.Lock.LockMonitoring and releases it in a finally block. Acquire, adjust and reset
 * re-read the record on "OK". Delete instead edits the local record.
 */
using AltaTix.Device.RMS;
using AltaTix.Interfaces.Enums;
using AltaTix.Interfaces.Interface;
using wDevicePortable.Driver.AdjustInfo;
using wDevicePortable.Driver.AdjustUser;
using wDevicePortable.Driver.DeleteAcquiredUser;
using wDevicePortable.Driver.ResetAdjustUser;
using AcquiredItem = AltaTix.Interfaces.Interface.AcquiredItem;

namespace AltaTix.Device
{
    /// <summary>
    /// Everything is inherited from HcdHumiAdjust except the record, which ReadAdjustInfoAsync
    /// creates as AdjustInfoDataHumiWithTemp_Probe. The inherited adapter typed on
    /// AdjustInfoDataHumi_Probe reads into that record.
    /// </summary>
    public class Hf3aHumiAdjust : HcdHumiAdjust
    {
        protected override AdjustInfoDataHumi_Probe CreateHumiAdjustInfo() => new AdjustInfoDataHumiWithTemp_Probe();
    }
    
    public class Hf3aHumiAdjustNfc : AdjustBase
    {
        /// <summary>
        /// Null until ReadAdjustInfoAsync runs. AdjustAsync and DeleteAcquiredAsync dereference it.
        /// </summary>
        private HF3AAdjustInfoHumiWithTemp _HumiAdjustInfo;
        public override MeasurePointType ValueType => MeasurePointType.Humi;

        public override IDevice Driver { get; set; }

        public override async Task ReadAdjustInfoAsync() {
            // Creates a fresh record before every public read, through the virtual factory.
            InitAdjustInfo();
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
            // The record goes directly to ReadObject, using the monitoring timeout instead of
            // ReceiveTimeout1.
            await ReadObject(_HumiAdjustInfo, Driver.Timing.MonitoringTimeout, 2);
            if(Status == "OK") {
                ApplyAdjustInfo();
                ApplyAcquireInfo();    
            }
        }
        
        private void ApplyAdjustInfo() {
            MaxAcquireCount = _HumiAdjustInfo.MaxAcquireCount;
            FactoryAdjustCount = _HumiAdjustInfo.FactoryAdjustCount;
            FactoryAdjustDate = _HumiAdjustInfo.FactoryAdjustDate;
            // Copies at most 10 references. For example, a count of 12 copies 10 and a count of 0
            // gives an empty array.
            FactoryAdjustRefs = _HumiAdjustInfo.FactoryAdjustRefs.AsSpan(0, Math.Min(10, FactoryAdjustCount)).ToArray();

            UserAdjustCount = _HumiAdjustInfo.UserAdjustCount;
            UserAdjustDate = _HumiAdjustInfo.UserAdjustDate;
            UserAdjustRefs = _HumiAdjustInfo.UserAdjustRefs.AsSpan(0, Math.Min(10, UserAdjustCount)).ToArray();
        }
        
        private void ApplyAcquireInfo() {
            Acquired.Clear();
            // A count above MaxAcquireCount yields no items. For example, with a maximum of 5, a
            // count of 9 gives an empty list.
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
        
        public override async Task AcquireAsync(float referenceValue, float measuredValue) {
            Driver.Lock.LockMonitoring = true;
            try {
                var acquireUser = CreateAcquireDataUser();
                acquireUser.RefValue = referenceValue;
                acquireUser.AcquireDate = DateTime.Now;

                // The command is written without an explicit timeout argument, unlike adjust and
                // reset.
                await WriteObject(acquireUser);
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
                // Uses the raw count from the last read. When it is zero nothing is written and
                // Status stays unchanged.
                if (_HumiAdjustInfo.AcquiredCount > 0) {
                    var adjustUser = CreateAdjustDataUser();
                    adjustUser.AdjustDate = DateTime.Now;
                    adjustUser.DeleteAcquired = true;

                    // The adjust write is given the AdjustTimeout value.
                    await WriteObject(adjustUser, AdjustTimeout);
                    if(Status == "OK") {
                        await ReadAdjustInfoAsyncInternal();
                    }    
                }
            }  finally {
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
                var resetAdjustUser = CreateResetAdjustDataUser();
                resetAdjustUser.ResetDate = DateTime.Now;

                // The reset write is given DefaultResetAdjustTimeout.
                await WriteObject(resetAdjustUser, DefaultResetAdjustTimeout);
                if(Status == "OK") {
                    await ReadAdjustInfoAsyncInternal();
                }
            } finally {
                Driver.Lock.LockMonitoring = false;
            }
        }

        public override async Task DeleteAcquiredAsync() {
            // Passes 0xFF, which goes through the same local-update path as any other index.
            await DeleteAcquiredAsync(0xFF);
        }

        public override async Task DeleteAcquiredAsync(int index) {
            Driver.Lock.LockMonitoring = true;
            try {
                var deleteAcquiredUser = CreateDeleteAcquiredDataUser();

                deleteAcquiredUser.DeleteIndex = (byte)index;
                
                await WriteObject(deleteAcquiredUser);
                if(Status == "OK") {
                    // Instead of reading the device again, the local record is edited with the int
                    // index (not the byte that was sent) and the list is rebuilt. The adjustment
                    // counts, dates and references are not refreshed.
                    _HumiAdjustInfo.RemoveAcquired(index);
                    ApplyAcquireInfo();
                }
            } finally {
                Driver.Lock.LockMonitoring = false;
            }
        }
        
        /// <summary>
        /// The factories are virtual so derived classes can swap the HF3A record and command types.
        /// The reset factory is private static and cannot be overridden.
        /// </summary>
        protected virtual HF3AAdjustInfoHumiWithTemp CreateHumiAdjustInfo() => new HF3AAdjustInfoHumiWithTemp();
        protected virtual AcquireUser_HF3A CreateAcquireDataUser() => new HF3AAcquireUserHumiDirect();
        protected virtual AdjustUser_HF3A CreateAdjustDataUser() => new HF3AAdjustUserHumi();
        private static ResetAdjustUser_HF3A CreateResetAdjustDataUser() => new HF3AResetAdjustUserHumi();
        protected virtual DeleteAcquiredUser_HF3A CreateDeleteAcquiredDataUser() => new HF3ADeleteAcquiredUserHumi();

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
