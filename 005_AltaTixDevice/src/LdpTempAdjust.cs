/*
 * Adjusts the temperature of an LDP sensor against a single reference point. AdjustAsync(float)
 * sends a DeviceAdjust carrying the reference and, on "OK", writes a DeviceFDAInfo record holding
 * that one point, then re-reads the record into the base properties. Acquiring, deleting points,
 * resetting and adjusting without a reference all throw NotSupportedException, in line with the
 * Characteristic flags and a MaxAcquireCount of 0.
 */
using AltaTix.Interfaces.Enums;
using AltaTix.Interfaces.Interface;
using System;
using System.Threading.Tasks;

// References for LDP
using IxlaVia.LowDp;

namespace AltaTix.Device
{
    /// <summary>LDP.TEMP adjustment class.</summary>
    public class LdpTempAdjust : AdjustBase
    {
        /// <summary>
        /// Cached record refilled by each read; UpdateAdjustFda edits this same instance before
        /// writing it back, so its other fields keep the values from the last read.
        /// </summary>
        private DeviceFDAInfo _FDAInfo;
        private IxlaVia.DeviceBase.DeviceAdjust _Adjust;

        /// <summary>Temperature measure point type.</summary>
        public override MeasurePointType ValueType => MeasurePointType.Temp;

        public override IDevice Driver { get; set; }

        /// <summary>Characteristic of adjustment function.</summary>
        public override AdjustCharacteristic Characteristic { get; } = new()
        {
            CanAcquire = false,
            CanAdjust = true,
            CanResetAdjust = false,
            HasAdjustInfo = true,
            RefMinValue = -100f,
            RefMaxValue = 200f
        };

        /// <summary>Constructor.</summary>
        public LdpTempAdjust()
        {
            _FDAInfo = new DeviceFDAInfo();
            _Adjust = new IxlaVia.DeviceBase.DeviceAdjust();
        }

        /// <summary>Read adjust info.</summary>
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

        /// <summary>Internal implementation of ReadAdjustInfoAsync.</summary>
        private async Task ReadAdjustInfoAsyncInternal()
        {
            // Read adjustment info
            await ReadObject(new IxlaViaReadOnlyAdapter<DeviceFDAInfo>(_FDAInfo)).ConfigureAwait(false);
            ApplyAdjustInfo();
        }

        /// <summary>Adjust with reference.</summary>
        public override async Task AdjustAsync(float referenceValue)
        {
            Driver.Lock.LockMonitoring = true;
            try
            {
                _Adjust.Action = IxlaVia.DeviceBase.DeviceAdjust.eAdjAction.Adjust;
                _Adjust.Parameter = IxlaVia.DeviceBase.DeviceAdjust.eAdjParameter.Temp;
                _Adjust.RefValue = referenceValue;
                _Adjust.ProbeNumber = 0;
                // The adjust write uses a fixed timeout of 4000 instead of the base-class adjust
                // timeouts; the FDA update and re-read follow only when it reports "OK".
                await WriteObject(new IxlaViaWriteOnlyAdapter<IxlaVia.DeviceBase.DeviceAdjust>(_Adjust), 4000).ConfigureAwait(false);
                if (Status == "OK")
                {
                    await UpdateAdjustFda(referenceValue).ConfigureAwait(false);
                    await ReadAdjustInfoAsyncInternal().ConfigureAwait(false);
                }
            }
            finally
            {
                Driver.Lock.LockMonitoring = false;
            }

        }

        /// <summary>Update FDA info after adjust.</summary>
        private async Task UpdateAdjustFda( float refvalue)
        {
            _FDAInfo.TempAdjustDate = DateTime.Now;
            // The count is 1, with a two-entry point array whose second slot is 0; ApplyAdjustInfo
            // cuts user refs to at most 1 entry, and the UserAdjustRefs set here is replaced by
            // the re-read that follows in AdjustAsync.
            _FDAInfo.TempAdjustCount = 1;
            _FDAInfo.TempAdjustPoints = new float[] { refvalue, 0f };
            UserAdjustRefs = new float[] { refvalue };
            await WriteObject(new IxlaViaWriteOnlyAdapter<DeviceFDAInfo>(_FDAInfo)).ConfigureAwait(false);
        }


        /// <summary>Apply adjust info.</summary>
        private void ApplyAdjustInfo()
        {
            // There is no acquisition on this sensor, so the capacity is 0; factory points are
            // capped at 2 and user points at 1.
            MaxAcquireCount = 0;
            FactoryAdjustCount = _FDAInfo.OriginalTempCount;
            FactoryAdjustDate = _FDAInfo.OriginalTempDate;
            FactoryAdjustRefs = _FDAInfo.OriginalTempPoints.AsSpan(0,
                Math.Min(2, FactoryAdjustCount)).ToArray();
            UserAdjustCount = _FDAInfo.TempAdjustCount;
            UserAdjustDate = _FDAInfo.TempAdjustDate;
            UserAdjustRefs = _FDAInfo.TempAdjustPoints.AsSpan(0,
                Math.Min(1, UserAdjustCount)).ToArray();
        }

        /// <summary>Throws because LDP temp does not have reset adjust function.</summary>
        public override Task ResetAdjustAsync()
        {
            // These overrides are not async, so each NotSupportedException is thrown at the call
            // rather than through a returned Task.
            throw new NotSupportedException("Acquire not supported for LDP");
        }

        /// <summary>Throws because LDP temp does not have acquired function.</summary>
        public override Task DeleteAcquiredAsync(int index)
        {
            throw new NotSupportedException("Acquire not supported for LDP");
        }

        /// <summary>Throws because LDP temp does not have acquired function.</summary>
        public override Task DeleteAcquiredAsync()
        {
            throw new NotSupportedException("Acquire not supported for LDP");
        }

        /// <summary>Throws because LDP temp does not have acquire function.</summary>
        public override Task AcquireAsync(float referenceValue, float measuredValue)
        {
            throw new NotSupportedException("Acquire not supported for LDP");
        }

        public override Task AdjustAsync()
        {
            // LDP TEMP does not support AdjustWithoutReference. use AdjustWithRefence.
            throw new NotSupportedException("AdjustAsync not supported without reference value");
        }
    }
}
