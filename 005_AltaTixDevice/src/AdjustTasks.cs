/*
 * Calibrates humidity and temperature probes through a device driver, one probe at a time. The
 * humidity classes send adjust commands that the device carries out itself, then read back the
 * status, the FDA record and the acquired points. The temperature classes keep at most two
 * acquired points in a DeviceTempAquire record, compute new coefficients locally and write them to
 * the device. Every public operation sets Driver.Lock.LockMonitoring for its whole run and clears
 * it in a finally block, and each step checks Status before the next one. The Hcc and Nfc
 * subclasses only change the transport wrapper used by ReadObject/WriteObject, and the Nfc ones
 * also change the reset timeout.
 */
using AltaTix.Interfaces.Interface;
using static IxlaVia.DeviceBase;
using static IxlaVia.HygroClip;
using System;
using System.Threading.Tasks;

namespace AltaTix.Device
{
    /// <summary>
    /// Class for adjusting type HC2-IE101 (Humidity sensor)
    /// </summary>
    public class Hc2HumiAdjust : Hc2AdjustBase
    {
        /// <summary>
        /// FDA record shared by reads and writes: it holds the factory and user adjust counts,
        /// dates and reference points, and the acquire date that every humidity point shows.
        /// </summary>
        private DeviceFDAInfo _FDAInfo;
        /// <summary>
        /// Device status; its Aquired count decides how many acquired points are read and shown.
        /// </summary>
        private IxlaVia.HygroClip.DeviceStatusInfo _StatusInfo;
        /// <summary>
        /// Buffer for the device's acquired points; Count and ReadMode or WriteMode are set before
        /// each transfer.
        /// </summary>
        private AquiredPoints _HumiAcquired;
        /// <summary>
        /// Command object reused by Acquire, Adjust, Reset and DeleteAcquired; each one sets
        /// Parameter, ProbeNumber and Action again before writing it.
        /// </summary>
        protected DeviceAdjust _Adjust;

        public override AltaTix.Interfaces.Enums.MeasurePointType ValueType => AltaTix.Interfaces.Enums.MeasurePointType.Humi;

        public override IDevice Driver { get; set; }
        /// <summary>
        /// Humidity references are accepted in the range 0 to 100.
        /// </summary>
        public override AdjustCharacteristic Characteristic { get; } = new AdjustCharacteristic
        {
            CanAcquire = true,
            CanAdjust = true,
            HasAdjustInfo = true,
            RefMinValue = 0,
            RefMaxValue = 100
        };

        public Hc2HumiAdjust() : base()
        {
            _FDAInfo = new DeviceFDAInfo();
            _StatusInfo = new DeviceStatusInfo();
            _HumiAcquired = new AquiredPoints();
            _Adjust = new DeviceAdjust();
        }

        /// <summary>
        /// Reads status once with ReceiveTimeout1, and only if that succeeds runs the full refresh.
        /// The refresh reads status again with MonitoringTimeout. The lock is released even if a
        /// read throws.
        /// </summary>
        public override async Task ReadAdjustInfoAsync()
        {
            Driver.Lock.LockMonitoring = true;
            try
            {
                await ReadObject(new IxlaViaReadOnlyAdapter<DeviceStatusInfo>(_StatusInfo), Driver.Timing.ReceiveTimeout1, 2);
                if (Status == "OK")
                    await ReadAdjustInfoAsyncInternal();
            }
            finally
            {
                Driver.Lock.LockMonitoring = false;
            }
        }

        /// <summary>
        /// The order matters: status must come first because its Aquired count sizes the points
        /// read in ReadHumiAcquired. Both Apply methods run even when a read failed, so they then
        /// use whatever the fields still hold from earlier reads or from the constructor.
        /// </summary>
        private async Task ReadAdjustInfoAsyncInternal()
        {
            await ReadObject(new IxlaViaReadOnlyAdapter<DeviceStatusInfo>(_StatusInfo), Driver.Timing.MonitoringTimeout, 2);
            if (Status == "OK")
                await ReadObject(new IxlaViaReadOnlyAdapter<DeviceFDAInfo>(_FDAInfo), Driver.Timing.MonitoringTimeout, 2);
            if (Status == "OK")
                await ReadHumiAcquired(AquiredPoints.eReadMode.AdjValues);
            ApplyAdjustInfo();
            ApplyAcquireInfo();
        }

        /// <summary>
        /// With a count of zero nothing is read and _HumiAcquired keeps its earlier contents.
        /// </summary>
        private async Task ReadHumiAcquired(AquiredPoints.eReadMode readMode)
        {
            if (_StatusInfo.Aquired > 0)
            {
                _HumiAcquired.Count = _StatusInfo.Aquired;
                _HumiAcquired.ReadMode = readMode;
                await ReadObject(new IxlaViaReadOnlyAdapter<AquiredPoints>(_HumiAcquired), Driver.Timing.MonitoringTimeout, 2);
            }
        }

        /// <summary>
        /// Only referenceValue goes into the command; measuredValue is not used here. On success
        /// the FDA acquire date is stamped and written, then everything is read again so the new
        /// point appears in Acquired.
        /// </summary>
        public override async Task AcquireAsync(float referenceValue, float measuredValue)
        {
            Driver.Lock.LockMonitoring = true;
            try
            {
                _Adjust.Parameter = DeviceAdjust.eAdjParameter.Humi;
                _Adjust.ProbeNumber = 0;
                _Adjust.RefValue = referenceValue;
                _Adjust.Action = DeviceAdjust.eAdjAction.Aquire;
                await WriteObject(new IxlaViaWriteOnlyAdapter<DeviceAdjust>(_Adjust));
                if (Status == "OK")
                {
                    await UpdateAcquireFda();
                    await ReadAdjustInfoAsyncInternal();
                }
            }
            finally
            {
                Driver.Lock.LockMonitoring = false;
            }
        }

        /// <summary>
        /// The write timeout grows with the number of points currently in Acquired, as computed by
        /// GetAdjustTimeout. On success the FDA record gets the user adjust date, count and
        /// references before the refresh.
        /// </summary>
        public override async Task AdjustAsync()
        {
            Driver.Lock.LockMonitoring = true;
            try
            {
                _Adjust.Parameter = DeviceAdjust.eAdjParameter.Humi;
                _Adjust.ProbeNumber = 0;
                _Adjust.Action = DeviceAdjust.eAdjAction.Adjust;
                int adjustTimeout = GetAdjustTimeout(Acquired.Count);
                await WriteObject(new IxlaViaWriteOnlyAdapter<DeviceAdjust>(_Adjust), adjustTimeout);
                if (Status == "OK")
                {
                    await UpdateAdjustFda();
                    await ReadAdjustInfoAsyncInternal();
                }
            }
            finally
            {
                Driver.Lock.LockMonitoring = false;
            }
        }

        /// <summary>
        /// Always throws; this probe type is adjusted only from previously acquired points.
        /// </summary>
        public override Task AdjustAsync(float referenceValue)
        {
            throw new NotSupportedException("AdjustAsync not supported with reference value");
        }

        /// <summary>
        /// ResetAdjustTimeout comes from the base class, and the Nfc variants override it. On
        /// success only HumiAdjustCount is zeroed in the FDA record; the stored dates and points
        /// stay as they are.
        /// </summary>
        public override async Task ResetAdjustAsync()
        {
            Driver.Lock.LockMonitoring = true;
            try
            {
                _Adjust.Parameter = DeviceAdjust.eAdjParameter.Humi;
                _Adjust.ProbeNumber = 0;
                _Adjust.Action = DeviceAdjust.eAdjAction.SetFactoryDefaults;
                await WriteObject(new IxlaViaWriteOnlyAdapter<DeviceAdjust>(_Adjust), ResetAdjustTimeout);
                if (Status == "OK")
                {
                    await UpdateResetFda();
                    await ReadAdjustInfoAsyncInternal();
                }
            }
            finally
            {
                Driver.Lock.LockMonitoring = false;
            }
        }

        /// <summary>
        /// An index past the last point returns without writing anything. Example with Count 5:
        /// index 4 only lowers Count to 4 and writes with CountOnly; index 2 removes that point and
        /// rewrites all points. A successful write is followed by a full refresh.
        /// </summary>
        public override async Task DeleteAcquiredAsync(int index)
        {
            Driver.Lock.LockMonitoring = true;
            try
            {
                if (index <= _HumiAcquired.Count - 1)
                {
                    if (index == _HumiAcquired.Count - 1)
                    {                  
                        _HumiAcquired.WriteMode = AquiredPoints.eWriteMode.CountOnly;
                        _HumiAcquired.Count--;
                    }
                    else if (index < _HumiAcquired.Count - 1)
                    {
                        _HumiAcquired.WriteMode = AquiredPoints.eWriteMode.All;
                        _HumiAcquired.DeletePoint(index);
                    }
                    await WriteObject(new IxlaViaWriteOnlyAdapter<AquiredPoints>(_HumiAcquired));
                    if (Status == "OK")
                        await ReadAdjustInfoAsyncInternal();
                }
            }
            finally
            {
                Driver.Lock.LockMonitoring = false;
            }
        }

        /// <summary>
        /// Sends the ClearAquired action and then reads back the now cleared state.
        /// </summary>
        public override async Task DeleteAcquiredAsync()
        {
            Driver.Lock.LockMonitoring = true;
            try
            {
                _Adjust.Parameter = DeviceAdjust.eAdjParameter.Humi;
                _Adjust.ProbeNumber = 0;
                _Adjust.Action = DeviceAdjust.eAdjAction.ClearAquired;
                await WriteObject(new IxlaViaWriteOnlyAdapter<DeviceAdjust>(_Adjust));
                if (Status == "OK")
                    await ReadAdjustInfoAsyncInternal();
            }
            finally
            {
                Driver.Lock.LockMonitoring = false;
            }
        }

        /// <summary>
        /// Uses local time; ApplyAcquireInfo later shows this single date on every humidity point.
        /// </summary>
        private async Task UpdateAcquireFda()
        {
            _FDAInfo.AquireDate = DateTime.Now;
            await WriteObject(new IxlaViaWriteOnlyAdapter<DeviceFDAInfo>(_FDAInfo), Driver.Timing.MonitoringTimeout, 2);
        }

        private async Task UpdateResetFda()
        {
            _FDAInfo.HumiAdjustCount = 0;
            await WriteObject(new IxlaViaWriteOnlyAdapter<DeviceFDAInfo>(_FDAInfo), Driver.Timing.MonitoringTimeout, 2);
        }

        /// <summary>
        /// References go into a zero-padded array of 10. Example: with 3 points, the FDA gets [r0,
        /// r1, r2, 0, … 0] while UserAdjustRefs gets only the 3 values. The count is cast to byte,
        /// so it must fit in 0 to 255.
        /// </summary>
        private async Task UpdateAdjustFda()
        {
            _FDAInfo.HumiAdjustDate = DateTime.Now;
            _FDAInfo.HumiAdjustCount = (byte)Acquired.Count;
            float[] values = new float[10];
            for (int i = 0; i < Math.Min(10, Acquired.Count); i++)
            {
                values[i] = Acquired[i].Reference;
            }
            _FDAInfo.HumiAdjustPoints = SetFloatArray(values, 10);
            UserAdjustRefs = SetFloatArray(values, Math.Min(10, Acquired.Count));
            await WriteObject(new IxlaViaWriteOnlyAdapter<DeviceFDAInfo>(_FDAInfo), Driver.Timing.MonitoringTimeout, 2);
        }

        /// <summary>
        /// MaxAcquireCount is fixed at 100; at most 10 factory and 10 user references are copied
        /// out of the FDA arrays.
        /// </summary>
        private void ApplyAdjustInfo()
        {
            MaxAcquireCount = 100;
            FactoryAdjustCount = _FDAInfo.OriginalHumiCount;
            FactoryAdjustDate = _FDAInfo.OriginalHumiDate;
            FactoryAdjustRefs = GetFloatArray(_FDAInfo.OriginalHumiPoints, Math.Min(10, FactoryAdjustCount));
            UserAdjustCount = _FDAInfo.HumiAdjustCount;
            UserAdjustDate = _FDAInfo.HumiAdjustDate;
            UserAdjustRefs = GetFloatArray(_FDAInfo.HumiAdjustPoints, Math.Min(10, UserAdjustCount));
            AcquiredCount = _StatusInfo.Aquired;
        }

        /// <summary>
        /// Copies the first length values through GetFloatArray; it is virtual, so derived classes
        /// can change it.
        /// </summary>
        protected virtual float[] SetFloatArray(float[] values, int length)
        {
            return GetFloatArray(values, length);
        }

        /// <summary>
        /// Returns a new array of the first length elements. It throws IndexOutOfRangeException if
        /// values is shorter than length, and returns an empty array for length 0.
        /// </summary>
        protected virtual float[] GetFloatArray(float[] values, int length)
        {
            float[] ret = new float[length];
            for (int i = 0; i < length; i++)
            {
                ret[i] = values[i];
            }
            return ret;
        }

        /// <summary>
        /// Rebuilds Acquired from scratch. A count above 100 is treated as no points. Each point
        /// gets the FDA acquire date, a reference converted by GetAcquiredFloat and a Measured
        /// value of NaN. AdjValues must hold at least AcquiredCount entries.
        /// </summary>
        private void ApplyAcquireInfo()
        {
            Acquired.Clear();
            if (AcquiredCount > 100)
                AcquiredCount = 0;
            for (int i = 0; i < AcquiredCount; i++)
            {
                Acquired.Add(new AcquiredItem
                {
                    Time = _FDAInfo.AquireDate,
                    Reference = GetAcquiredFloat(_HumiAcquired.AdjValues[i]),
                    Measured = float.NaN
                });
            }
        }

        /// <summary>
        /// The raw value is in hundredths, so 4523 becomes 45.23.
        /// </summary>
        protected virtual float GetAcquiredFloat(ushort value)
        {
            return value / 100f;
        }

        /// <summary>
        /// Piecewise scale in seconds, then converted to milliseconds, with fractions cut off by
        /// the int cast. Examples: 10 points give 8000, 20 give (int)(5*0.4667+8)=10, so 10000, 40
        /// give (int)(9*2.3684+15)=36, so 36000, and 60 give (int)(9*6.1224+60)=115, so 115000.
        /// </summary>
        private int GetAdjustTimeout(int aquiredCount)
        {
            int timeout;
            if (aquiredCount <= 15)
                timeout = 8;
            else if (aquiredCount <= 30)
                timeout = (int)((aquiredCount - 15) * 0.46666667f + 8);
            else if (aquiredCount <= 50)
                timeout = (int)((aquiredCount - 31) * 2.368421f + 15);
            else
                timeout = (int)((aquiredCount - 51) * 6.122449f + 60);
            return timeout * 1000;
        }
    }

    /// <summary>
    /// Class for adjusting type HC2-IE101 (Humidity sensor)
    /// </summary>
    public class Hc2HumiAdjustHcc : Hc2HumiAdjust
    {

        /// <summary>
        /// Adds 500 to ReceiveTimeout1 on the passed timing object itself, then wraps the item for
        /// probe Index using that raised timeout. The reply status is stored in Status and also
        /// returned.
        /// </summary>
        protected override async Task<string> ReadObject(IReadable readItem, IDeviceTiming timing)
        {
            timing.ReceiveTimeout1 += 500;
            ReadOnlyHccWrapper<IReadable> adapter = new ReadOnlyHccWrapper<IReadable>(readItem)
            {
                ProbeNumber = Index,
                ReceiveTimeout = timing.ReceiveTimeout1
            };
            Status = await Driver.ReadAsync(adapter, timing);
            return Status;
        }

        /// <summary>
        /// Wraps the item for probe Index with the driver's current ReceiveTimeout1, without the
        /// extra 500 that reads get.
        /// </summary>
        protected override async Task<string> WriteObject(IWriteable writeItem)
        {
            WriteOnlyHccWrapper<IWriteable> adapter = new WriteOnlyHccWrapper<IWriteable>(writeItem)
            {
                ProbeNumber = Index,
                ReceiveTimeout = Driver.Timing.ReceiveTimeout1
            };
            Status = await Driver.WriteAsync(adapter);
            return Status;
        }
    }

    /// <summary>
    /// Class for adjusting type HC2-IE101 (Humidity sensor)
    /// </summary>
    public class Hc2HumiAdjustNfc : Hc2HumiAdjust
    {
        /// <summary>
        /// Nfc resets wait 10000 instead of the base value.
        /// </summary>
        protected override int ResetAdjustTimeout => 10000;

        /// <summary>
        /// The cast throws InvalidCastException if readItem does not implement ILimitedReadable. A
        /// new AsciiProtocol is created on every call.
        /// </summary>
        protected override async Task<string> ReadObject(IReadable readItem, IDeviceTiming timing)
        {
            ReadOnlyNfcWrapper<ILimitedReadable, Protocol.AsciiProtocol> adapter = new ReadOnlyNfcWrapper<ILimitedReadable, Protocol.AsciiProtocol>((ILimitedReadable)readItem, new Protocol.AsciiProtocol());
            Status = await Driver.ReadAsync(adapter, timing);
            return Status;
        }

        /// <summary>
        /// Wraps the item in an Nfc write wrapper with a new AsciiProtocol and stores the reply
        /// status in Status.
        /// </summary>
        protected override async Task<string> WriteObject(IWriteable writeItem)
        {
            WriteOnlyNfcWrapper<IWriteable, Protocol.AsciiProtocol> adapter = new WriteOnlyNfcWrapper<IWriteable, Protocol.AsciiProtocol>(writeItem, new Protocol.AsciiProtocol());
            Status = await Driver.WriteAsync(adapter);
            return Status;
        }
    }

    /// <summary>
    /// Class for adjusting type HC2-IE401/501 (Temperature sensor)
    /// </summary>
    public class Hc2TempAdjust : Hc2AdjustBase
    {
        private DeviceFDAInfo _FDAInfo;
        /// <summary>
        /// Device acquire record with two reference/nominal slots, a count and one date shared by
        /// both slots; it is written back after every change.
        /// </summary>
        private DeviceTempAquire _TempAcquired;
        /// <summary>
        /// Coefficients A, B, Importance and Offset read from the device; AdjustAsync changes them
        /// and writes them back.
        /// </summary>
        private DeviceTempCoefficients _TempCoeff;

        public override AltaTix.Interfaces.Enums.MeasurePointType ValueType => AltaTix.Interfaces.Enums.MeasurePointType.Temp;

        public override IDevice Driver { get; set; }
        /// <summary>
        /// Temperature references are accepted in the range -100 to 200.
        /// </summary>
        public override AdjustCharacteristic Characteristic { get; } = new AdjustCharacteristic
        {
            CanAcquire = true,
            CanAdjust = true,
            HasAdjustInfo = true,
            RefMinValue = -100,
            RefMaxValue = 200
        };

        public Hc2TempAdjust() : base()
        {
            _FDAInfo = new DeviceFDAInfo();
            _TempAcquired = new DeviceTempAquire();
            _TempCoeff = new DeviceTempCoefficients();
        }

        /// <summary>
        /// Same two-stage read as the humidity class: the acquire record first, and the full
        /// refresh only if that read succeeds.
        /// </summary>
        public override async Task ReadAdjustInfoAsync()
        {
            Driver.Lock.LockMonitoring = true;
            try
            {
                await ReadObject(new IxlaViaReadOnlyAdapter<DeviceTempAquire>(_TempAcquired), Driver.Timing.ReceiveTimeout1, 2);
                if (Status == "OK")
                    await ReadAdjustInfoAsyncInternal();
            }
            finally
            {
                Driver.Lock.LockMonitoring = false;
            }
        }

        /// <summary>
        /// Reads the acquire record, then FDA, then coefficients, each only if the previous read
        /// was OK. The Apply methods always run, using the last values held.
        /// </summary>
        private async Task ReadAdjustInfoAsyncInternal()
        {
            await ReadObject(new IxlaViaReadOnlyAdapter<DeviceTempAquire>(_TempAcquired), Driver.Timing.MonitoringTimeout, 2);
            if (Status == "OK")
                await ReadObject(new IxlaViaReadOnlyAdapter<DeviceFDAInfo>(_FDAInfo), Driver.Timing.MonitoringTimeout, 2);
            if (Status == "OK")
                await ReadObject(new IxlaViaReadOnlyAdapter<DeviceTempCoefficients>(_TempCoeff), Driver.Timing.MonitoringTimeout, 2);
            ApplyAdjustInfo();
            ApplyAcquireInfo();
        }

        /// <summary>
        /// Slot choice: a count of 0, or an invalid count above 2, starts over in slot 1; a count
        /// of 1 fills slot 2. With a count of 2 the slots stay as they are and only the date is
        /// rewritten. If the write fails, the count is decremented. On success only the local list
        /// is rebuilt, without reading the device again.
        /// </summary>
        public override async Task AcquireAsync(float referenceValue, float measuredValue)
        {
            Driver.Lock.LockMonitoring = true;
            try
            {
                if (_TempAcquired.AquireCount == 0 || _TempAcquired.AquireCount > 2)
                {
                    _TempAcquired.RefValue1 = referenceValue;
                    _TempAcquired.NominalValue1 = measuredValue;
                    _TempAcquired.AquireCount = 1;
                }
                else if (_TempAcquired.AquireCount == 1)
                {
                    _TempAcquired.RefValue2 = referenceValue;
                    _TempAcquired.NominalValue2 = measuredValue;
                    _TempAcquired.AquireCount = 2;
                }
                _TempAcquired.AquireDate = DateTime.Now;
                await WriteObject(new IxlaViaWriteOnlyAdapter<DeviceTempAquire>(_TempAcquired));
                if (Status == "OK")
                {
                    ApplyAcquireInfo();
                }
                else
                {
                    _TempAcquired.AquireCount--;
                }
            }
            finally
            {
                Driver.Lock.LockMonitoring = false;
            }
        }

        /// <summary>
        /// Nothing happens without acquired points. One point changes only Offset, and two points
        /// go through TempAdjust2Pt. UpdateAdjustAcquired zeroes the device count before
        /// UpdateAdjustFda runs, but Acquired is rebuilt only in the final refresh, so the FDA
        /// still records the points used.
        /// </summary>
        public override async Task AdjustAsync()
        {
            Driver.Lock.LockMonitoring = true;
            try
            {
                if (_TempAcquired.AquireCount > 0)
                {
                    if (_TempAcquired.AquireCount == 1)
                        Adjust1P();
                    else
                        Adjust2P();
                    await WriteObject(new IxlaViaWriteOnlyAdapter<DeviceTempCoefficients>(_TempCoeff));
                    if (Status == "OK")
                        await UpdateAdjustAcquired();
                    if (Status == "OK")
                        await UpdateAdjustFda();
                    if (Status == "OK")
                        await ReadAdjustInfoAsyncInternal();
                }
            }
            finally
            {
                Driver.Lock.LockMonitoring = false;
            }
        }

        /// <summary>
        /// Coefficients are reset to their defaults and written first. The FDA record with count 0
        /// is written only if that succeeds, using ResetAdjustTimeout.
        /// </summary>
        public override async Task ResetAdjustAsync()
        {
            Driver.Lock.LockMonitoring = true;
            try
            {
                _TempCoeff.SetToDefault();
                _FDAInfo.TempAdjustCount = 0;
                await WriteObject(new IxlaViaWriteOnlyAdapter<DeviceTempCoefficients>(_TempCoeff));
                if (Status == "OK")
                    await WriteObject(new IxlaViaWriteOnlyAdapter<DeviceFDAInfo>(_FDAInfo), ResetAdjustTimeout, 2);
                if (Status == "OK")
                    await ReadAdjustInfoAsyncInternal();
            }
            finally
            {
                Driver.Lock.LockMonitoring = false;
            }
        }

        /// <summary>
        /// Indexes above 1, or an empty record, are ignored. Deleting index 0 moves slot 2 into
        /// slot 1 before lowering the count. Example: with count 2, deleting index 0 leaves old
        /// point 2 as point 1 with count 1.
        /// </summary>
        public override async Task DeleteAcquiredAsync(int index)
        {
            Driver.Lock.LockMonitoring = true;
            try
            {
                if (index <= 1 && _TempAcquired.AquireCount > 0)
                {
                    if (index == 0)
                    {
                        _TempAcquired.RefValue1 = _TempAcquired.RefValue2;
                        _TempAcquired.NominalValue1 = _TempAcquired.NominalValue2;
                    }
                    _TempAcquired.AquireCount -= 1;
                    await WriteObject(new IxlaViaWriteOnlyAdapter<DeviceTempAquire>(_TempAcquired));
                    if (Status == "OK")
                        ApplyAcquireInfo();
                }
            }
            finally
            {
                Driver.Lock.LockMonitoring = false;
            }
        }

        /// <summary>
        /// Only the count is zeroed; the slot values stay in the record but are hidden by the
        /// count.
        /// </summary>
        public override async Task DeleteAcquiredAsync()
        {
            Driver.Lock.LockMonitoring = true;
            try
            {
                _TempAcquired.AquireCount = 0;
                await WriteObject(new IxlaViaWriteOnlyAdapter<DeviceTempAquire>(_TempAcquired));
                if (Status == "OK")
                    ApplyAcquireInfo();
            }
            finally
            {
                Driver.Lock.LockMonitoring = false;
            }
        }

        /// <summary>
        /// Clears the device's acquired count after a successful coefficient write.
        /// </summary>
        private async Task UpdateAdjustAcquired()
        {
            _TempAcquired.AquireCount = 0;
            await WriteObject(new IxlaViaWriteOnlyAdapter<DeviceTempAquire>(_TempAcquired), Driver.Timing.MonitoringTimeout, 2);
        }

        /// <summary>
        /// At most two references are stored in the FDA record. UserAdjustRefs is sized by
        /// Acquired.Count, which ApplyAcquireInfo keeps at 2 or fewer. The count is cast to byte.
        /// </summary>
        private async Task UpdateAdjustFda()
        {
            _FDAInfo.TempAdjustDate = DateTime.Now;
            _FDAInfo.TempAdjustCount = (byte)Acquired.Count;
            float[] values = new float[2];
            UserAdjustRefs = new float[Acquired.Count];
            for (int i = 0; i < Math.Min(2, Acquired.Count); i++)
            {
                values[i] = Acquired[i].Reference;
                UserAdjustRefs[i] = Acquired[i].Reference;
            }
            _FDAInfo.TempAdjustPoints = values;
            await WriteObject(new IxlaViaWriteOnlyAdapter<DeviceFDAInfo>(_FDAInfo));
        }

        public override async Task AdjustAsync(float referenceValue)
        {
            throw new NotSupportedException("AdjustAsync not supported with reference value");
        }

        /// <summary>
        /// MaxAcquireCount is 2. AsSpan throws if a points array is shorter than the count it is
        /// sliced with.
        /// </summary>
        private void ApplyAdjustInfo()
        {
            MaxAcquireCount = 2;
            FactoryAdjustCount = _FDAInfo.OriginalTempCount;
            FactoryAdjustDate = _FDAInfo.OriginalTempDate;
            FactoryAdjustRefs = _FDAInfo.OriginalTempPoints.AsSpan(0, Math.Min(2, FactoryAdjustCount)).ToArray();
            UserAdjustCount = _FDAInfo.TempAdjustCount;
            UserAdjustDate = _FDAInfo.TempAdjustDate;
            UserAdjustRefs = _FDAInfo.TempAdjustPoints.AsSpan(0, Math.Min(2, UserAdjustCount)).ToArray();
        }

        /// <summary>
        /// A count above 2 is treated as empty. Both items share the record's single acquire date.
        /// </summary>
        private void ApplyAcquireInfo()
        {
            Acquired.Clear();
            AcquiredCount = _TempAcquired.AquireCount;
            if (AcquiredCount > 2)
                AcquiredCount = 0;
            if (AcquiredCount > 0)
                Acquired.Add(GetAcquiredItem(_TempAcquired.AquireDate, _TempAcquired.RefValue1, _TempAcquired.NominalValue1));
            if (AcquiredCount > 1)
                Acquired.Add(GetAcquiredItem(_TempAcquired.AquireDate, _TempAcquired.RefValue2, _TempAcquired.NominalValue2));
        }

        /// <summary>
        /// Builds one list entry from a slot's date, reference and measured value.
        /// </summary>
        private AcquiredItem GetAcquiredItem(DateTime date, float refValue, float measuredValue)
        {
            return new AcquiredItem()
            {
                Time = date,
                Reference = refValue,
                Measured = measuredValue
            };
        }

        /// <summary>
        /// Scales Offset so that (Importance + Offset) times the polynomial 1 + a·x + b·x² at the
        /// reference equals the old product at the nominal value. The factor 100 cancels. Example:
        /// a=0.004, b=0, Importance 100, Offset 0, t=20, ref=21: v=10800, divisor=108.4, new
        /// Offset≈-0.369. A, B and Importance are left unchanged.
        /// </summary>
        private void Adjust1P()
        {
            float t = _TempAcquired.NominalValue1;
            float a = _TempCoeff.CoefficientA;
            float b = _TempCoeff.CoefficientB;

            float v = 100 * (1 + a * t + b * t * t) * (_TempCoeff.Importance + _TempCoeff.Offset);

            float referenceTemp = _TempAcquired.RefValue1;

            float divisor = 100 * (1 + a * referenceTemp + b * referenceTemp * referenceTemp);
            _TempCoeff.Offset = v / divisor - _TempCoeff.Importance;
        }

        /// <summary>
        /// Passes the shared acquire record and coefficient object to TempAdjust2Pt. AdjustAsync
        /// then writes _TempCoeff as it stands after this call.
        /// </summary>
        private void Adjust2P()
        {
            TempAdjust2Pt tempAdjust2Pt = new TempAdjust2Pt()
            {
                TempAquire = _TempAcquired,
                TempCoeff = _TempCoeff
            };
            tempAdjust2Pt.CalcTempCoeff();
        }
    }

    /// <summary>
    /// Class for adjusting type HC2-IE401 (Temperature sensor)
    /// </summary>
    public class Hc2TempAdjustHcc : Hc2TempAdjust
    {
        /// <summary>
        /// Same as the humidity Hcc read: it raises the passed timing's ReceiveTimeout1 by 500 and
        /// addresses probe Index.
        /// </summary>
        protected override async Task<string> ReadObject(IReadable readItem, IDeviceTiming timing)
        {
            timing.ReceiveTimeout1 += 500;
            ReadOnlyHccWrapper<IReadable> adapter = new ReadOnlyHccWrapper<IReadable>(readItem)
            {
                ProbeNumber = Index,
                ReceiveTimeout = timing.ReceiveTimeout1
            };
            Status = await Driver.ReadAsync(adapter, timing);
            return Status;
        }

        /// <summary>
        /// Addresses probe Index with the driver's unchanged ReceiveTimeout1.
        /// </summary>
        protected override async Task<string> WriteObject(IWriteable writeItem)
        {
            WriteOnlyHccWrapper<IWriteable> adapter = new WriteOnlyHccWrapper<IWriteable>(writeItem)
            {
                ProbeNumber = Index,
                ReceiveTimeout = Driver.Timing.ReceiveTimeout1
            };
            Status = await Driver.WriteAsync(adapter);
            return Status;
        }
    }

    /// <summary>
    /// Class for adjusting type HC2-IE401/501 (Temperature sensor)
    /// </summary>
    public class Hc2TempAdjustNfc : Hc2TempAdjust
    {
        /// <summary>
        /// Nfc resets of the coefficient and FDA writes wait 10000 instead of the base value.
        /// </summary>
        protected override int ResetAdjustTimeout => 10000;

        /// <summary>
        /// Throws InvalidCastException if readItem is not an ILimitedReadable; a new AsciiProtocol
        /// is created for each read.
        /// </summary>
        protected override async Task<string> ReadObject(IReadable readItem, IDeviceTiming timing)
        {
            ReadOnlyNfcWrapper<ILimitedReadable, Protocol.AsciiProtocol> adapter = new ReadOnlyNfcWrapper<ILimitedReadable, Protocol.AsciiProtocol>((ILimitedReadable)readItem, new Protocol.AsciiProtocol());
            Status = await Driver.ReadAsync(adapter, timing);
            return Status;
        }

        /// <summary>
        /// Wraps the item for Nfc with a new AsciiProtocol and keeps the reply in Status.
        /// </summary>
        protected override async Task<string> WriteObject(IWriteable writeItem)
        {
            WriteOnlyNfcWrapper<IWriteable, Protocol.AsciiProtocol> adapter = new WriteOnlyNfcWrapper<IWriteable, Protocol.AsciiProtocol>(writeItem, new Protocol.AsciiProtocol());
            Status = await Driver.WriteAsync(adapter);
            return Status;
        }
    }

}
