/*
 * Drives humidity adjustment through one path. AdjustAsync(float) stores the reference in a reused
 * HL1HumiAdjust object and writes it through a write-only adapter. When Status then reads "OK", it
 * waits one minute before returning. Every other operation of the base contract throws
 * NotSupportedException, which matches the characteristic flags that allow adjust only.
 */
using Microsoft.Extensions.Logging;
using IxlaVia.HL1;
using System;
using System.Threading.Tasks;
using AltaTix.Interfaces.Interface;

namespace AltaTix.Device
{
    public class AzHumiAdjust : AdjustBase
    {
        /// <summary>
        /// Created once in the constructor and reused, so each AdjustAsync call overwrites the
        /// previous Reference before the write.
        /// </summary>
        private HL1HumiAdjust _Adjust;

        public override Interfaces.Enums.MeasurePointType ValueType => global::AltaTix.Interfaces.Enums.MeasurePointType.Humi;

        public override IDevice Driver { get; set; }

        public override AdjustCharacteristic Characteristic { get; } = new AdjustCharacteristic
        {
            CanAcquire = false,        // No acquire support  
            CanAdjust = true,          // Supports adjust requests
            HasAdjustInfo = false,     // No adjust status info
            RefMinValue = 0.0f,        // Reference limits
            RefMaxValue = 100f,
            DisallowedRangeMin = 45f,  // 45-55 range not allowed
            DisallowedRangeMax = 55f,
            MaxAdjustDiff = 10.0f,
            NeedsManualInteraction = true
        };

        public AzHumiAdjust()
        {
            _Adjust = new HL1HumiAdjust();
        }

        public override async Task ReadAdjustInfoAsync()
        {
            // Because the method is async, the exception is not raised at the call; it is stored
            // in the returned Task and surfaces when that Task is awaited.
            throw new NotSupportedException("ReadAdjustInfo not supported");
        }

        public override async Task AcquireAsync(float referenceValue, float measuredValue)
        {
            throw new NotSupportedException("Acquire not supported");
        }

        public override async Task AdjustAsync()
        {
            throw new NotSupportedException("Adjust not supported without reference value");
        }

        public override async Task AdjustAsync(float referenceValue)
        {
            _Adjust.Reference = referenceValue;
            await WriteObject(new IxlaViaWriteOnlyAdapter<HL1HumiAdjust>(_Adjust), DefaultResetAdjustTimeout);
            //必要的延迟，让设备有充足的时间执行调整
            if (Status == "OK")
            {
                // The wait is skipped when the write did not leave Status at "OK", so a failed
                // write returns at once instead of after a minute.
                await Task.Delay(TimeSpan.FromMinutes(1));
            }
        }

        public override async Task ResetAdjustAsync()
        {
            throw new NotSupportedException("ResetAdjustAsync not supported");
        }

        public override async Task DeleteAcquiredAsync(int index)
        {
            throw new NotSupportedException("DeleteAcquiredAsync not supported");
        }

        public override async Task DeleteAcquiredAsync()
        {
            throw new NotSupportedException("DeleteAcquiredAsync not supported");
        }
    }
}
