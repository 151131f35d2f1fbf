/*
 * The USB probe driver base. It sets firmware memory geometry, USB feature flags and probe timing.
 * InitAdjust builds humidity and temperature adjust objects linked back to this driver.
 */
using System.Collections.Generic;
using AltaTix.Interfaces.Interface;
using AltaTix.Device.RMS;

namespace AltaTix.Device
{
    public class HF3ABase_USB : RmsDeviceBaseProbe
    {
        /// <summary>
        /// With 128 pages, the firmware area is 128 × 2048 = 262144 bytes.
        /// </summary>
        protected override int FirmwarePageSize => 2048;
        protected override int FirmwarePageCount => 128;


        public override IDeviceCharacteristic Characteristic { get; }

        public HF3ABase_USB()
        {
            Characteristic = new HF3ACharacteristic_USB();
            Timing = new RmsProbeTiming();
        }

        public override void InitAdjust() {
            Adjust = new List<IAdjust>(new IAdjust[]
            {
                new Hf3aHumiAdjust{
                    Driver = this,
                },
                new HcdTempAdjust{
                    Driver = this,
                }
            });
        }
    }
}
