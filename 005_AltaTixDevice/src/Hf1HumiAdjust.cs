/*
 * Humidity adjustment for the HF1, supporting only a direct adjustment to a supplied reference
 * value. AdjustAsync(float) stores the reference on one reused device adjust object and writes
 * that object with the default reset-adjust timeout. Every other operation throws
 * NotSupportedException, including adjustment without a reference, reading adjust info, acquiring,
 * resetting and deleting.
 */
using AltaTix.Interfaces.Enums;
using AltaTix.Interfaces.Interface;
using AzDevice.HF1;
using System;
using System.Threading.Tasks;

namespace AltaTix.Device
{
    public class Hf1HumiAdjust : AdjustBase
    {
        AzDevice.HF1.HF1HumiAdjust _Adjust;

        public override MeasurePointType ValueType => MeasurePointType.Humi;

        public override IDevice? Driver { get; set; }

        /// <summary>
        /// RefMinValue and RefMaxValue equal the two entries of HF1.LimitedReferenceValues, 35 and
        /// 80 %rh; CanAcquire and HasAdjustInfo are false, in line with the methods that throw.
        /// </summary>
        public override AdjustCharacteristic Characteristic { get; } = new ()
        {
            CanAcquire = false,
            CanAdjust = true,
            HasAdjustInfo = false, // Enable this to allow read adjust data with AdjustInfo class
            RefMinValue = 35.0f, //min for adjust test adapter
            RefMaxValue = 80.0f, //max for adjust test adapter
            DisallowedRangeMin = 35.1f, // Lower bound of the disallowed range
            DisallowedRangeMax = 79.9f, // Upper bound of the disallowed range
            MaxAdjustDiff = 20.0f // Maximum adjustment difference for adjust device values
        };   

        public Hf1HumiAdjust()
        {
            _Adjust = new();
        }

        public override async Task ReadAdjustInfoAsync()
        {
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

        public async override Task AdjustAsync(float referenceValue)
        {
            _Adjust.Reference = referenceValue;
            // The reference stays on the reused object, so each call overwrites the previous value
            // before the object is written to the device.
            await WriteObject(_Adjust, DefaultResetAdjustTimeout);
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
