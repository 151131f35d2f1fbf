/*
 * Handles differential pressure adjustment for PF4 devices. AcquireAsync sends an acquire command
 * with a reference value, AdjustAsync applies the adjust only when acquired points exist, and the
 * delete and reset methods clear points or the user adjust. Each supported operation raises
 * Driver.Lock.LockMonitoring and sends a numbered DeviceTest command. While Status stays "OK", it
 * then rewrites the FDA object, re-reads AcquiredDataUser, or both, so the base-class counts,
 * dates and Acquired list follow the device. The protected fields, UpdateAdjustFda and
 * ApplyAdjustInfo let a subclass add commands on the same state.
 */
using System;
using System.Threading.Tasks;
using System.Text.Json;
using System.Globalization;
using IxlaVia.PF5; // For PF4 and PF5 devices
using AltaTix.Interfaces.Interface; // For IReadable, IWriteable, ICommand
using AltaTix.Interfaces.Enums;


namespace AltaTix.Device
{
    public class Pf4DiffPressureAdjust : AdjustBase
    {
        //相关
        protected DeviceFDAInfo _FDAInfo;
        protected DeviceTest _DeviceTest;

        /// <summary>
        /// Filled by ReadObject and turned into the Acquired list by ApplyAcquireInfo; its point
        /// count feeds AcquiredCount, which gates AdjustAsync and lengthens its wait.
        /// </summary>
        protected AcquiredDataUser _AcquiredData;

        /// <summary>
        /// 关联的目标类型，背后值类型的指json文件中“MeasureValueName”值中包含的类型，将在Startup时根据类型创建TargetDevice
        /// </summary>
        public override MeasurePointType ValueType => MeasurePointType.DiffPressure;

        public override IDevice Driver { get; set; }

        public override AdjustCharacteristic Characteristic { get; } = new AdjustCharacteristic
        {
            CanAcquire = true,
            CanAdjust = true,
            HasAdjustInfo = true,
            RefMinValue = -5000,
            RefMaxValue = 5000
        };

        public Pf4DiffPressureAdjust()
        {
            _FDAInfo = new DeviceFDAInfo();
            _DeviceTest = new DeviceTest();
            _AcquiredData = new AcquiredDataUser();
        }

        public override async Task ReadAdjustInfoAsync()
        {
            Driver.Lock.LockMonitoring = true;
            try
            {
                // The FDA read and its apply come first, so the adjust fields are already set even
                // if the later acquired-data read fails.
                await ReadObject(new IxlaViaReadOnlyAdapter<DeviceFDAInfo>(_FDAInfo));
                if (Status == "OK")
                {
                    ApplyAdjustInfo();
                }
                if (Status == "OK")
                {
                    await ReadObject(new IxlaViaReadOnlyAdapter<AcquiredDataUser>(_AcquiredData));
                }
                if (Status == "OK")
                {
                    ApplyAcquireInfo();
                }
            }
            finally
            {
                Driver.Lock.LockMonitoring = false;
            }
        }

        public override async Task AcquireAsync(float referenceValue, float measuredValue)
        {
            // The flag is cleared in finally, so a thrown read or write cannot leave it set.
            Driver.Lock.LockMonitoring = true;
            try
            {
                //执行采集命令
                _DeviceTest.TestNumber = 51;
                //执行设置命令的延迟去掉，因为设置命令的执行时间与调整命令的延迟有关，调整命令的延迟与传感器平均时间有关，和传感器类型有关
                _DeviceTest.Parameter = "0;" + referenceValue.ToString(CultureInfo.InvariantCulture);
                // measuredValue is not sent; only the reference goes into the parameter, so 12.5
                // becomes "0;12.5" with the invariant decimal dot.
                await ReadObject(new IxlaViaReadOnlyAdapter<DeviceTest>(_DeviceTest), _DeviceTest.TestDelay);
                // If OK, read acquired state back into Acquired list
                if (Status == "OK")
                {
                    await ReadObject(new IxlaViaReadOnlyAdapter<AcquiredDataUser>(_AcquiredData));
                }
                if (Status == "OK")
                {
                    ApplyAcquireInfo();
                }
            }
            finally
            {
                Driver.Lock.LockMonitoring = false;
            }
        }

        public override async Task AdjustAsync()
        {
            Driver.Lock.LockMonitoring = true;
            try
            {
                // With no acquired points the method sends nothing and leaves Status and the FDA
                // object untouched, so an adjust request before any acquire has no effect.
                if (AcquiredCount > 0)
                {
                    //执行调整命令
                    _DeviceTest.TestNumber = 52;
                    //执行设置命令的延迟去掉，因为设置命令的执行时间与调整命令的延迟有关，调整命令的延迟与传感器平均时间有关，和传感器类型有关
                    _DeviceTest.Parameter = "1;";
                    //在收到后台2秒统计后的1.5秒时间中，用计算的收集数量*2s  进行计算(运算效率关系，设备改变需要一定时间)
                    int delay = _DeviceTest.TestDelay + AcquiredCount * 1500;
                    // With a TestDelay of 2000 and 4 acquired points, the wait is 2000 + 4 * 1500
                    // = 8000.
                    await ReadObject(new IxlaViaReadOnlyAdapter<DeviceTest>(_DeviceTest), delay);
                    // Update adjust FDA on success
                    if (Status == "OK")
                    {
                        await UpdateAdjustFda();
                    }
                    if (Status == "OK")
                    {
                        ApplyAdjustInfo();
                    }
                    // Reload acquired state
                    if (Status == "OK")
                    {
                        // Re-reading after the adjust keeps Acquired and AcquiredCount equal to
                        // what the device reports now rather than before the command.
                        await ReadObject(new IxlaViaReadOnlyAdapter<AcquiredDataUser>(_AcquiredData));
                    }
                    if (Status == "OK")
                    {
                        ApplyAcquireInfo();
                    }
                }
            }
            finally
            {
                Driver.Lock.LockMonitoring = false;
            }
        }

        /// <summary>
        /// 带修正值的AdjustAsync方法正常情况下不会被调用，不做具体实现
        /// </summary>
        /// <param name="referenceValue"></param>
        /// <returns></returns>
        public override async Task AdjustAsync(float referenceValue)
        {
            throw new NotSupportedException("AdjustAsync not supported with reference value");
        }

        public override async Task ResetAdjustAsync()
        {
            Driver.Lock.LockMonitoring = true;
            try
            {
                //执行调整命令
                _DeviceTest.TestNumber = 54;
                //执行设置命令的延迟去掉，因为设置命令的执行时间与调整命令的延迟有关，调整命令的延迟与传感器平均时间有关，和传感器类型有关
                _DeviceTest.Parameter = "";
                // Reset sends an empty parameter with a fixed wait of 1000 and refreshes only the
                // adjust fields; the Acquired list is not re-read here.
                await ReadObject(new IxlaViaReadOnlyAdapter<DeviceTest>(_DeviceTest), 1000);
                // Update adjust FDA on success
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
            Driver.Lock.LockMonitoring = true;
            try
            {
                //执行删除命令
                _DeviceTest.TestNumber = 53;
                //index=255说明删除所有采集点
                _DeviceTest.Parameter = index.ToString();
                // A call with index 255 sends exactly the same command as the parameterless
                // overload below.
                await ReadObject(new IxlaViaReadOnlyAdapter<DeviceTest>(_DeviceTest), _DeviceTest.TestDelay);
                // Reload acquired state on success
                if (Status == "OK")
                {
                    await ReadObject(new IxlaViaReadOnlyAdapter<AcquiredDataUser>(_AcquiredData));
                }
                if (Status == "OK")
                {
                    ApplyAcquireInfo();
                }
            }
            finally
            {
                Driver.Lock.LockMonitoring = false;
            }
        }

        public override async Task DeleteAcquiredAsync()
        {
            Driver.Lock.LockMonitoring = true;
            try
            {
                //执行删除命令
                _DeviceTest.TestNumber = 53;
                //index=255说明删除所有采集点
                _DeviceTest.Parameter = "255";
                await ReadObject(new IxlaViaReadOnlyAdapter<DeviceTest>(_DeviceTest), _DeviceTest.TestDelay);
                // Reload acquired state on success
                if (Status == "OK")
                {
                    await ReadObject(new IxlaViaReadOnlyAdapter<AcquiredDataUser>(_AcquiredData));
                }
                if (Status == "OK")
                {
                    ApplyAcquireInfo();
                }
            }
            finally
            {
                Driver.Lock.LockMonitoring = false;
            }
        }

        protected async Task UpdateAdjustFda()
        {
            // Only the user pressure fields change; the factory fields held in the same object are
            // written back untouched. Pf5DiffPressureAdjust reuses this method after its null
            // adjust.
            _FDAInfo.PressureAdjustDate = DateTime.Now;
            _FDAInfo.PressureAdjustID = 1;

            await WriteObject(new IxlaViaWriteOnlyAdapter<DeviceFDAInfo>(_FDAInfo));
        }

        private async Task UpdateResetFda()
        {
            // Only the ID is cleared; PressureAdjustDate keeps its last value and is still
            // reported as UserAdjustDate.
            _FDAInfo.PressureAdjustID = 0;
            await WriteObject(new IxlaViaWriteOnlyAdapter<DeviceFDAInfo>(_FDAInfo));
        }

        /// <summary>
        /// 更新DetectorAdjust的内部数据
        /// </summary>
        protected void ApplyAdjustInfo()
        {
            //读取用户调整状态=》 Factory adjust (if performed at least once)
            MaxAcquireCount = 31;
            // A nonzero ID yields a count of 1 and zero yields 0, so PressureAdjustID = 1 after
            // UpdateAdjustFda gives UserAdjustCount = 1. MaxAcquireCount is reset to 31 on every
            // call.
            FactoryAdjustCount = _FDAInfo.OriginalPressureAdjustID == 0 ? 0 : 1;
            FactoryAdjustDate = _FDAInfo.OriginalPressureAdjustDate;
            FactoryAdjustRefs = new float[] { };

            // User adjust
            UserAdjustCount = _FDAInfo.PressureAdjustID == 0 ? 0 : 1;
            UserAdjustDate = _FDAInfo.PressureAdjustDate;
            UserAdjustRefs = new float[] { };
        }

        private void ApplyAcquireInfo()
        {
            // The list is cleared before refilling, so repeated reads replace rather than append.
            // AcquiredCount is taken from the array length, so three points on the device give a
            // count of 3 and three items in device order.
            Acquired.Clear();
            //读取用户设备采集的数据信息
            AcquiredCount = _AcquiredData.AcquiredPoints.Length;
            foreach (var item in _AcquiredData.AcquiredPoints)
            {
                Acquired.Add(GetAcquiredItem(item.ReferenceValue, item.MeasuredValue));
            }
        }

        /// <summary>
        /// 构建采集数据
        /// </summary>
        /// <param name="refValue"></param>
        /// <param name="measuredValue"></param>
        /// <returns></returns>
        private AcquiredItem GetAcquiredItem(float refValue, float measuredValue)
        {
            return new AcquiredItem { Reference = refValue, Measured = measuredValue };
        }
    }
}
