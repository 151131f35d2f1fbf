/*
 * Adjusts the dew point of an LDP sensor that keeps its adjustment in humidity. Acquiring converts
 * the reference dew point to humidity at the current temperature with LdpCalculator.CalcHumi, and
 * reading converts each stored raw humidity and temperature pair back to a dew point with CalcDp.
 * Each device operation sets Driver.Lock.LockMonitoring and writes a DeviceAdjust or data object
 * through the IxlaVia write adapter. On "OK" it first writes back an updated DeviceFDAInfo record,
 * then re-reads everything through three chained reads before filling the base properties.
 * LdpFpAdjust reuses all of this with IsFrostPoint set to true.
 */
using AltaTix.Interfaces.Enums;
using AltaTix.Interfaces.Interface;
using System;
using System.Linq;
using System.Threading.Tasks;
// References for LDP
using IxlaVia.LowDp;

namespace AltaTix.Device
{
    /// <summary>LDP.DP adjustment class.</summary>
    public class LdpDpAdjust : AdjustBase
    {
        /// <summary>
        /// Cached copies of the device records, refilled by each read: _FDAInfo carries adjustment
        /// counts, dates and points, _StatusInfo the acquired count and _HumiAcquired the raw
        /// acquired points. _Adjust is one command object reused by every operation, so fields an
        /// operation does not set keep their last values.
        /// </summary>
        private DeviceFDAInfo _FDAInfo;
        private InternalSensorData _StatusInfo;
        private HumiAcquiredData _HumiAcquired;
        private IxlaVia.DeviceBase.DeviceAdjust _Adjust;

        /// <summary>Measure point value type.</summary>
        public override MeasurePointType ValueType => MeasurePointType.DewPoint;

        public override IDevice Driver { get; set; }

        /// <summary>
        /// Selects frost point instead of dew point in every CalcDp and CalcHumi call here;
        /// LdpFpAdjust overrides it to true.
        /// </summary>
        protected virtual bool IsFrostPoint { get => false; }

        /// <summary>Characteristic of adjustment function.</summary>
        public override AdjustCharacteristic Characteristic { get; } = new()
        {
            CanAcquire = true,
            CanAdjust = true,
            HasAdjustInfo = true,
            NeedsTemperature = true,
            RefMinValue = -80f,
            RefMaxValue = 100f
        };

        // >>>>> constructor
        public LdpDpAdjust()
        {
            _FDAInfo = new DeviceFDAInfo();
            _StatusInfo = new InternalSensorData();
            _HumiAcquired = new HumiAcquiredData();
            _Adjust = new IxlaVia.DeviceBase.DeviceAdjust();
        }

        public override async Task ReadAdjustInfoAsync()
        {
            Driver.Lock.LockMonitoring = true;
            try
            {
                await ReadAdjustInfoAsyncInternal().ConfigureAwait(false);
            }
            finally
            {
                Driver.Lock.LockMonitoring = false;
            }
        }

        private async Task ReadAdjustInfoAsyncInternal()
        {
            // Read adjustment info
            await ReadObject(new IxlaViaReadOnlyAdapter<DeviceFDAInfo>(_FDAInfo)).ConfigureAwait(false);
            // Read status info
            if (Status == "OK")
            {
                // Each read runs only if Status is still "OK" after the previous one, so a failure
                // stops the chain.
                await ReadObject(new IxlaViaReadOnlyAdapter<InternalSensorData>(_StatusInfo)).ConfigureAwait(false);
            }
            // If acquired points are available, read acquired points
            if (Status == "OK" && _StatusInfo.AcquiredCount > 0)
            {
                // Acquired points are fetched, with AdjustTimeout, only when the sensor reports
                // some; with a count of zero _HumiAcquired keeps its old contents, but
                // ApplyAcquireInfo then reads none of them.
                await ReadObject(new IxlaViaReadOnlyAdapter<HumiAcquiredData>(_HumiAcquired), AdjustTimeout).ConfigureAwait(false);
            }
            if (Status == "OK")
            {
                // Adjust info is applied first because it sets AcquiredCount, which
                // ApplyAcquireInfo then bounds and loops over.
                ApplyAdjustInfo();
                ApplyAcquireInfo();
            }
        }

        /// <summary>Acquire DP point.</summary>
        public override async Task AcquireAsync(float referenceValue, float measuredValue)
        {
            Driver.Lock.LockMonitoring = true;
            try
            {
                // The dew point reference becomes a humidity at _TemperatureValue, which is why
                // Characteristic sets NeedsTemperature.
                float humiAcq = LdpCalculator.CalcHumi(_TemperatureValue, referenceValue, IsFrostPoint);
                _Adjust.Action = IxlaVia.DeviceBase.DeviceAdjust.eAdjAction.Aquire;
                _Adjust.Parameter = IxlaVia.DeviceBase.DeviceAdjust.eAdjParameter.Humi;
                _Adjust.RefValue = humiAcq;
                _Adjust.RefValueResolution = 3;
                _Adjust.ProbeNumber = 0;
                await WriteObject(new IxlaViaWriteOnlyAdapter<IxlaVia.DeviceBase.DeviceAdjust>(_Adjust)).ConfigureAwait(false);
                if (Status == "OK")
                {
                    // The FDA record is written before the re-read, so the refreshed acquired
                    // items, whose Time comes from _FDAInfo.AquireDate, already carry the new
                    // date.
                    await UpdateAcquireFda().ConfigureAwait(false);
                    await ReadAdjustInfoAsyncInternal().ConfigureAwait(false);
                }
            }
            finally
            {
                Driver.Lock.LockMonitoring = false;
            }
        }

        /// <summary>Adjust without reference.</summary>
        public override async Task AdjustAsync()
        {
            Driver.Lock.LockMonitoring = true;
            try
            {
                _Adjust.Action = IxlaVia.DeviceBase.DeviceAdjust.eAdjAction.Adjust;
                _Adjust.Parameter = IxlaVia.DeviceBase.DeviceAdjust.eAdjParameter.Humi;
                _Adjust.ProbeNumber = 0;

                // The timeout grows with the number of acquired points from the last read; see
                // GetAdjustTimeout.
                int timeout = GetAdjustTimeout(Acquired.Count);
                await WriteObject(new IxlaViaWriteOnlyAdapter<IxlaVia.DeviceBase.DeviceAdjust>(_Adjust), timeout).ConfigureAwait(false);
                if (Status == "OK")
                {
                    // UpdateAdjustFda must run before the re-read because it copies the references
                    // from Acquired as the list stood at adjust time, and the re-read rebuilds
                    // that list.
                    await UpdateAdjustFda().ConfigureAwait(false);
                    await ReadAdjustInfoAsyncInternal().ConfigureAwait(false);
                }
            }
            finally
            {
                Driver.Lock.LockMonitoring = false;
            }
        }

        /// <summary>Confirm AdjustReference is not supported for LDP.
        /// LDP only supports AdjustWithoutReference.
        /// LDP adjustment calculates adjustment average values,
        /// so reference value is not needed.</summary>
        public override async Task AdjustAsync(float referenceValue)
        {
            // "Reference" dp is used for acquired species on the LDP sensor side, so individual "Reference" cannot be specified
            throw new NotSupportedException("AdjustAsync not supported with reference value");
        }

        /// <summary>Reset adjust.</summary>
        public override async Task ResetAdjustAsync()
        {
            Driver.Lock.LockMonitoring = true;
            try
            {
                _Adjust.Parameter = IxlaVia.DeviceBase.DeviceAdjust.eAdjParameter.Humi;
                _Adjust.ProbeNumber = 0;
                _Adjust.Action = IxlaVia.DeviceBase.DeviceAdjust.eAdjAction.SetFactoryDefaults;
                await WriteObject(new IxlaViaWriteOnlyAdapter<IxlaVia.DeviceBase.DeviceAdjust>(_Adjust), DefaultResetAdjustTimeout).ConfigureAwait(false);
                if (Status == "OK")
                {
                    // After restoring factory defaults, the user adjust count in the FDA record is
                    // set to 0, so the refreshed UserAdjustCount reads 0.
                    await UpdateResetFda().ConfigureAwait(false);
                    await ReadAdjustInfoAsyncInternal().ConfigureAwait(false);
                }
            }
            finally
            {
                Driver.Lock.LockMonitoring = false;
            }
        }

        /// <summary>Delete acquired point at the index.</summary>
        public override async Task DeleteAcquiredAsync(int index)
        {
            Driver.Lock.LockMonitoring = true;
            try
            {
                // An index past the cached count is ignored without a device call; otherwise the
                // point is removed from the cached data and the whole structure is written back,
                // instead of sending a delete command.
                if (index <= _HumiAcquired.AcquiredCount - 1)
                {
                    _HumiAcquired.DeletePoint(index);
                    await WriteObject(new IxlaViaWriteOnlyAdapter<HumiAcquiredData>(_HumiAcquired)).ConfigureAwait(false);
                    if (Status == "OK")
                    {
                        await ReadAdjustInfoAsyncInternal().ConfigureAwait(false);
                    }
                }
            }
            finally
            {
                Driver.Lock.LockMonitoring = false;
            }
        }

        /// <summary>Delete all acquired points.</summary>
        public override async Task DeleteAcquiredAsync()
        {
            Driver.Lock.LockMonitoring = true;
            try
            {
                _Adjust.Parameter = IxlaVia.DeviceBase.DeviceAdjust.eAdjParameter.Humi;
                _Adjust.ProbeNumber = 0;
                // Clearing all points is a DeviceAdjust action, unlike single deletion, which
                // rewrites the acquired data.
                _Adjust.Action = IxlaVia.DeviceBase.DeviceAdjust.eAdjAction.ClearAquired;
                await WriteObject(new IxlaViaWriteOnlyAdapter<IxlaVia.DeviceBase.DeviceAdjust>(_Adjust)).ConfigureAwait(false);
                if (Status == "OK")
                {
                    await ReadAdjustInfoAsyncInternal().ConfigureAwait(false);
                }
            }
            finally
            {
                Driver.Lock.LockMonitoring = false;
            }
        }

        /// <summary>Update FDA info after acquire.</summary>
        private async Task UpdateAcquireFda()
        {
            _FDAInfo.AquireDate = DateTime.Now;
            await WriteObject(new IxlaViaWriteOnlyAdapter<DeviceFDAInfo>(_FDAInfo)).ConfigureAwait(false);
        }

        /// <summary>Update FDA info after reset.</summary>
        private async Task UpdateResetFda()
        {
            _FDAInfo.HumiAdjustCount = 0;
            await WriteObject(new IxlaViaWriteOnlyAdapter<DeviceFDAInfo>(_FDAInfo)).ConfigureAwait(false);
        }

        /// <summary>Update FDA info after adjust.</summary>
        private async Task UpdateAdjustFda()
        {
            _FDAInfo.HumiAdjustDate = DateTime.Now;
            // The count is stored as a byte and the references in a fixed 10-entry array; e.g. 12
            // acquired points give HumiAdjustCount 12, the first 10 references in refs, and a
            // UserAdjustRefs of length 12 whose last two entries stay 0.
            _FDAInfo.HumiAdjustCount = (byte)Acquired.Count;
            float[] refs = new float[10];
            UserAdjustRefs = new float[Acquired.Count];
            for (int idx = 0; idx < Math.Min(10, Acquired.Count); idx++)
            {
                refs[idx] = Acquired[idx].Reference;
                UserAdjustRefs[idx] = Acquired[idx].Reference;
            }
            _FDAInfo.HumiAdjustPoints = refs;
            await WriteObject(new IxlaViaWriteOnlyAdapter<DeviceFDAInfo>(_FDAInfo)).ConfigureAwait(false);
        }

        /// <summary>Apply adjust info.</summary>
        private void ApplyAdjustInfo()
        {
            // The acquired capacity is fixed at 100 for this sensor, and the factory and user
            // reference lists are capped at 10 entries, matching the 10-entry array that
            // UpdateAdjustFda writes.
            MaxAcquireCount = 100;
            FactoryAdjustCount = _FDAInfo.OriginalHumiCount;
            FactoryAdjustDate = _FDAInfo.OriginalHumiDate;
            FactoryAdjustRefs = _FDAInfo.OriginalHumiPoints.AsSpan(0,
                Math.Min(10, FactoryAdjustCount)).ToArray();
            UserAdjustCount = _FDAInfo.HumiAdjustCount;
            UserAdjustDate = _FDAInfo.HumiAdjustDate;
            UserAdjustRefs = _FDAInfo.HumiAdjustPoints.AsSpan(0,
                Math.Min(10, UserAdjustCount)).ToArray();
            // AcquiredCount comes from the status record, not from _HumiAcquired, and is bounded
            // in ApplyAcquireInfo.
            AcquiredCount = _StatusInfo.AcquiredCount;
        }

        /// <summary>Apply acquired points info.</summary>
        private void ApplyAcquireInfo()
        {
            Acquired.Clear();
            // A count above 100 is treated as invalid and leaves Acquired empty.
            if (AcquiredCount > 100)
            {
                AcquiredCount = 0;
            }

            for (int idx = 0; idx < AcquiredCount; idx++)
            {
                float humi = LowDpValueToHumi(_HumiAcquired.NominalValues[idx]);
                // Each stored humidity and temperature pair is turned back into a dew or frost
                // point with CalcDp, so Reference is in the same quantity the caller passed to
                // AcquireAsync.
                float temp = _HumiAcquired.TemperatureValues[idx] / 100f;     // x10^-2 to celsius
                Acquired.Add(new AcquiredItem
                {
                    Time = _FDAInfo.AquireDate,           // NOTE : Time is currently the date of the most recent acquisition.
                    Reference = LdpCalculator.CalcDp(humi, temp, IsFrostPoint),
                    Measured = float.NaN
                });
            }
        }

        /// <summary>Convert low dp humidity sensor raw data to humidity. 100.000% in "20000" type. </summary>
        private float LowDpValueToHumi( float value)
        {
            // Raw encoding: exactly 20000 means 100 %, values above 10000 hold hundredths of a
            // percent offset by 10000 (12345 gives 23.45), and the rest hold thousandths (8500
            // gives 8.5).
            if (value == 20000.0f)
            {
                return 100.0f;
            }
            else if (value > 10000.0f)
            {
                return (value - 10000.0f) / 100.0f;
            }
            else
            {
                return value / 1000f;
            }
        }

        private int GetAdjustTimeout( int aquiredCount )
        {
            int msec;
            // The branch values are seconds, scaled to milliseconds on return, and the pieces join
            // up: up to 15 points give 8 s, 30 and 31 give 15 s, 50 and 51 give 60 s. For example,
            // 20 points give (5·0.4667)+8 = 10.33, truncated to 10, i.e. 10000 ms; 40 points give
            // (9·2.3684)+15 = 36 s.
            if (aquiredCount <= 15)
            {
                msec = 8;
            }
            else if (aquiredCount <= 30)
            {
                msec = (int)((((aquiredCount -15)) * 0.46666667f) + 8f);
            }
            else if (aquiredCount <= 50)
            {
                msec = (int)((((aquiredCount -31)) * 2.368421f) + 15f);
            }
            else
            {
                msec = (int)((((aquiredCount - 51)) * 6.122449f)+ 60f);
            }
            return msec * 1000; // 1000 mill sec
        }
    }
}
