/*
 * Extends the PF4 differential pressure adjust with a null adjust. AdjustNullAsync sends test
 * number 41 with the fixed parameter "10;10;" and a fixed wait of 20000, then records a user
 * adjust in the FDA object and refreshes the adjust fields through the inherited methods. Its
 * Characteristic adds CanNullAdjust to otherwise identical flags, and acquired points are not
 * re-read after a null adjust.
 */
using IxlaVia.PF5;
using System;
using System.Threading.Tasks;
using AltaTix.Interfaces.Interface;

namespace AltaTix.Device
{
    public class Pf5DiffPressureAdjust : Pf4DiffPressureAdjust
    {
        public override async Task AdjustNullAsync()
        {
            Driver.Lock.LockMonitoring = true;
            try
            {
                //执行调整命令
                _DeviceTest.TestNumber = 41;
                //执行设置命令的延迟去掉，因为设置命令的执行时间与调整命令的延迟有关，调整命令的延迟与传感器平均时间有关，和传感器类型有关
                //可调传感器的参数为：传感器的参考值-单点零点调整
                _DeviceTest.Parameter = "10;10;";
                await ReadObject(new IxlaViaReadOnlyAdapter<DeviceTest>(_DeviceTest), 20000);
                // Update adjust FDA on success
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

        public override AdjustCharacteristic Characteristic { get; } = new AdjustCharacteristic
        {
            CanAcquire = true,
            CanNullAdjust = true,
            CanAdjust = true,
            HasAdjustInfo = true,
            RefMinValue = -5000,
            RefMaxValue = 5000
        };
    }
}
