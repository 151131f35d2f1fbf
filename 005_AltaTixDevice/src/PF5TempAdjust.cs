/*
 * Handles temperature adjustment for PF5 devices by exchanging two objects with the device.
 * DeviceFDAInfo holds factory and user PT100 adjust IDs and dates, and DeviceTest carries a
 * numbered command and its parameter string. ReadAdjustInfoAsync reads the FDA object and copies
 * it into the base-class adjust fields. AdjustAsync(float) and ResetAdjustAsync send a test
 * command, then rewrite the user part of the FDA object and refresh the same fields. Each step
 * runs only while Status still reads "OK", and the acquire and delete operations throw
 * NotSupportedException.
 */
using System;
using System.Threading.Tasks;
using System.Text.Json;
using System.Globalization;
using IxlaVia.PF5; // For PF5 devices
using AltaTix.Interfaces.Interface; // For IReadable, IWriteable, ICommand
using AltaTix.Interfaces.Enums;

namespace AltaTix.Device
{
    /// <summary>
    /// Temperature adjustment implementation for PF5 series devices.
    /// Supports adjust with a reference value, no acquiring/deleting support.
    /// </summary>
    public class PF5TempAdjust : AdjustBase
    {
        //相关
        private DeviceFDAInfo _FDAInfo;
        //用于存放设备调整相关的变量定义
        private DeviceTest _DeviceTest;

        /// <summary>
        /// Temperature
        /// </summary>
        public override MeasurePointType ValueType => MeasurePointType.Temp;
        


        public override IDevice Driver { get; set; }

        public override AdjustCharacteristic Characteristic { get; } = new AdjustCharacteristic
        {
            CanAcquire = false,
            CanAdjust = true,
            HasAdjustInfo = true,
            RefMinValue = -200,
            RefMaxValue = 200
        };

        public PF5TempAdjust()
        {
            _FDAInfo = new DeviceFDAInfo();
            _DeviceTest = new DeviceTest();
        }

        public override async Task ReadAdjustInfoAsync()
        {
            // Read FDA info which contains PT100 adjust data for PF5
            await ReadObject(new IxlaViaReadOnlyAdapter<DeviceFDAInfo>(_FDAInfo));
            if (Status == "OK")
            {
                ApplyAdjustInfo();
            }
        }

        public override async Task AcquireAsync(float referenceValue, float measuredValue)
        {
            // PF5 簡易機種では調整相关操作非対応
            throw new NotSupportedException("AcquireAsync not supported ");
        }

        public override async Task AdjustAsync()
        {
            throw new NotSupportedException("AdjustAsync not supported without reference value");
        }

        public override async Task AdjustAsync(float referenceValue)
        {
            // The monitoring flag stays raised across the command, the FDA write and the refresh,
            // and the finally block clears it even if a step throws.
            Driver.Lock.LockMonitoring = true;
            try
            {
                //执行调整命令
                _DeviceTest.TestNumber = 45;
                // InvariantCulture keeps a dot as decimal separator whatever the machine locale,
                // so a reference of 23.5 is sent as "2;23.5".
                _DeviceTest.Parameter = "2;" + referenceValue.ToString(CultureInfo.InvariantCulture);
                //在收到后台2秒统计后的1.5秒时间中，用计算的收集数量*2s  进行计算(运算效率关系，设备改变需要一定时间)
                int delay = _DeviceTest.TestDelay + AcquiredCount * 1500;
                // The computed wait is passed along with the command read; for example, a
                // TestDelay of 2000 and 3 acquired points give 2000 + 4500 = 6500.
                await ReadObject(new IxlaViaReadOnlyAdapter<DeviceTest>(_DeviceTest), delay);
                // Update adjust FDA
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

        //目前只有PT100和PF5支持此功能
        public override async Task ResetAdjustAsync()
        {
            Driver.Lock.LockMonitoring = true;
            try
            {
                //执行调整命令
                _DeviceTest.TestNumber = 46;
                _DeviceTest.Parameter = "2" + ";";
                // Reset uses test number 46 with only the "2;" prefix and a fixed wait of 1000,
                // not a value derived from TestDelay.
                await ReadObject(new IxlaViaReadOnlyAdapter<DeviceTest>(_DeviceTest), 1000);
                // Update adjust FDA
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

        public override async Task DeleteAcquiredAsync(int index)
        {
            // PF5 簡易機種では調整相关操作非対応
            throw new NotSupportedException("Acquire not supported ");
        }

        public override async Task DeleteAcquiredAsync()
        {
            // PF5 簡易機種では調整相关操作非対応
            throw new NotSupportedException("Acquire not supported ");
        }

        private async Task UpdateAdjustFda()
        {
            // Only the user PT100 fields change before the whole FDA object held in memory is
            // written back; the ID of 1 is what ApplyAdjustInfo counts as one user adjust.
            _FDAInfo.PT100AdjustDate = DateTime.Now;
            _FDAInfo.PT100AdjustID = 1;

            await WriteObject(new IxlaViaWriteOnlyAdapter<DeviceFDAInfo>(_FDAInfo));
        }

        private async Task UpdateResetFda()
        {
            // Reset clears only the ID and leaves PT100AdjustDate as it was, so ApplyAdjustInfo
            // then reports zero user adjusts while still exposing the old date.
            _FDAInfo.PT100AdjustID = 0;
            await WriteObject(new IxlaViaWriteOnlyAdapter<DeviceFDAInfo>(_FDAInfo));

        }

        private void ApplyAdjustInfo()
        {
            // Factory adjust (if performed at least once)
            MaxAcquireCount = 31;
            // Counts are 0 or 1, since any nonzero ID counts as one adjust. The reference lists
            // are set empty on every call.
            FactoryAdjustCount = _FDAInfo.OriginalPT100AdjustID == 0 ? 0 : 1;
            FactoryAdjustDate = _FDAInfo.OriginalPT100AdjustDate;
            FactoryAdjustRefs = new float[] { };

            // User adjust
            UserAdjustCount = _FDAInfo.PT100AdjustID == 0 ? 0 : 1;
            UserAdjustDate = _FDAInfo.PT100AdjustDate;
            UserAdjustRefs = new float[] { };
        }
    }
}
