/*
 * Runs pressure-difference adjustment on a CRP5 device. Each operation sends a numbered test
 * through DeviceTest and then records the result in DeviceFDAInfo. Null adjust, reference adjust
 * and reset each run their test, write the FDA info back with an updated adjust ID, and refresh
 * the public adjust properties from it. Each later step runs only while Status is still "OK".
 * Every operation sets Driver.Lock.LockMonitoring before talking to the device and clears it in a
 * finally block. Point acquisition is refused with NotSupportedException.
 */
using System;
using System.Globalization;
using System.Threading.Tasks;
using IxlaVia.CRP5;
using AltaTix.Interfaces.Interface;
using AltaTix.Interfaces.Enums;
using AltaTix.Interfaces.Classes;

namespace AltaTix.Device
{
    public class Crp5DiffPressureAdjust : AdjustBase
    {
        /// <summary>
        /// Filled by ReadAdjustInfoAsync, then changed and written back by the adjust methods.
        /// Fields those methods leave untouched are written back with the values from the last
        /// read, or with constructor defaults if no read has run.
        /// </summary>
        private DeviceFDAInfo _FDAInfo;
        /// <summary>
        /// Reused for every test. TestNumber and Parameter are overwritten before each call.
        /// </summary>
        private DeviceTest _DeviceTest;

        public override MeasurePointType ValueType {   get { return MeasurePointType.Difference; } }
        public override IDevice Driver { get; set; }
        /// <summary>
        /// Reference values are accepted from -5000 to 5000. Acquisition is off, matching the
        /// members below that throw.
        /// </summary>
        public override AdjustCharacteristic Characteristic {get; } = new AdjustCharacteristic()
        {
            CanAcquire = false,
            CanNullAdjust = true,
            CanAdjust = true,
            HasAdjustInfo = true,
            HasCalibrationMode = true,
            RefMinValue = -5000,
            RefMaxValue = 5000
        };

        public Crp5DiffPressureAdjust()
        {
            _FDAInfo = new DeviceFDAInfo();
            _DeviceTest = new DeviceTest();
        }

        public override async Task ReadAdjustInfoAsync()
        {
            // The finally block clears the lock flag even if the read throws.
            Driver.Lock.LockMonitoring = true;
            try
            {
                await ReadObject(new IxlaViaReadOnlyAdapter<DeviceFDAInfo>(_FDAInfo));
                // If the read fails, the adjust properties keep their previous values.
                if (Status == "OK")
                {
                    ApplyAdjustInfo();
                }
            }
            finally
            {
                Driver.Lock.LockMonitoring = false;
            }
        }

        public override async Task AdjustNullAsync()
        {
            Driver.Lock.LockMonitoring = true;
            try
            {
                _DeviceTest.TestNumber = 46;
                _DeviceTest.Parameter = "2;20;20";
                // Uses a 25000 ms receive timeout with the two retries set by GetTiming.
                await ReadObject(new IxlaViaReadOnlyAdapter<DeviceTest>(_DeviceTest), 25000);

                if (Status == "OK")
                {
                    await UpdateAdjustFda();
                }

                // Checked again because UpdateAdjustFda overwrites Status with the result of the
                // write.
                if (Status == "OK")
                {
                    ApplyAdjustInfo();
                }
            }
            finally
            {
                Driver.Lock.LockMonitoring = false;
            }
        }

        public override async Task AcquireAsync(Single referenceValue, Single measuredValue)
        {
            throw new NotSupportedException("Acquire not supported for CRP5");
        }

        public override async Task AdjustAsync()
        {
            throw new NotSupportedException("AdjustAsync not supported without reference value");
        }

        public override async Task AdjustAsync(Single referenceValue)
        {
            Driver.Lock.LockMonitoring = true;
            try
            {
                _DeviceTest.TestNumber = 45;
                // Invariant culture keeps the decimal point fixed. For example, a reference of
                // 12.5 gives "2;20;12.5" on any locale.
                _DeviceTest.Parameter = $"2;20;{referenceValue.ToString(CultureInfo.InvariantCulture)}";
                await ReadObject(new IxlaViaReadOnlyAdapter<DeviceTest>(_DeviceTest), 6000);

                if (Status == "OK")
                {
                    await UpdateAdjustFda();
                }

                if (Status == "OK")
                {
                    ApplyAdjustInfo();
                }
            }
            finally
            {
                Driver.Lock.LockMonitoring = false;
            }
        }

        public override async Task ResetAdjustAsync()
        {
            Driver.Lock.LockMonitoring = true;
            try
            {
                // After test 47 succeeds, UpdateResetFda clears the user adjust ID, so
                // ApplyAdjustInfo then reports UserAdjustCount 0.
                _DeviceTest.TestNumber = 47;
                _DeviceTest.Parameter = "";
                await ReadObject(new IxlaViaReadOnlyAdapter<DeviceTest>(_DeviceTest), 1000);

                if (Status == "OK")
                {
                    await UpdateResetFda();
                }

                if (Status == "OK")
                {
                    ApplyAdjustInfo();
                }

            }
            finally
            {
                Driver.Lock.LockMonitoring = false;
            }
        }

        public override async Task SetCalibrationMode(CalibrationMode mode)
        {
            Driver.Lock.LockMonitoring = true;
            try
            {
                // The mode's integer value indexes this array, so a mode outside 0 to 2 throws
                // IndexOutOfRangeException. Status is not checked here, and the caller reads the
                // outcome from Status.
                string[] values = { "0;0;", "1;0;", "1;1;" };
                _DeviceTest.TestNumber = 6;
                _DeviceTest.Parameter = values[(int)mode];
                await ReadObject(new IxlaViaReadOnlyAdapter<DeviceTest>(_DeviceTest), 1000);
            }
            finally
            {
                Driver.Lock.LockMonitoring = false;
            }
        }

        public override async Task DeleteAcquiredAsync(int index)
        {
            throw new NotSupportedException("Acquire not supported for CRP5");
        }

        public override async Task DeleteAcquiredAsync()
        {
            throw new NotSupportedException("Acquire not supported for CRP5");
        }

        #region PRIVATE
        private async Task UpdateAdjustFda()
        {
            // Stamps the local time and sets the ID to 1, which ApplyAdjustInfo turns into
            // UserAdjustCount 1.
            _FDAInfo.PressureAdjustDate = DateTime.Now;
            _FDAInfo.PressureAdjustID = 1;
            await WriteObject(new IxlaViaWriteOnlyAdapter<DeviceFDAInfo>(_FDAInfo));
        }

        private async Task UpdateResetFda()
        {
            // Only the ID is cleared and PressureAdjustDate is kept, so UserAdjustDate still shows
            // the previous adjust date after a reset.
            _FDAInfo.PressureAdjustID = 0;
            await WriteObject(new IxlaViaWriteOnlyAdapter<DeviceFDAInfo>(_FDAInfo));
        }

        /// <summary>
        /// Each count is 1 when the matching ID is nonzero and 0 otherwise. For example,
        /// OriginalPressureAdjustID 3 gives FactoryAdjustCount 1. Reference arrays are left empty
        /// and MaxAcquireCount is 0 because no points are acquired.
        /// </summary>
        private void ApplyAdjustInfo()
        {
            MaxAcquireCount = 0;

            FactoryAdjustCount = _FDAInfo.OriginalPressureAdjustID != 0 ? 1 : 0;
            FactoryAdjustDate = _FDAInfo.OriginalPressureAdjustDate;
            FactoryAdjustRefs = new Single[0];

            UserAdjustCount = _FDAInfo.PressureAdjustID != 0 ? 1 : 0;
            UserAdjustDate = _FDAInfo.PressureAdjustDate;
            UserAdjustRefs = new float[0];
        }
        #endregion
    }
}
