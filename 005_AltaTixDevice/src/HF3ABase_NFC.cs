/*
 * The NFC driver base for this device. The constructor fixes the NFC feature flags. InitAdjust
 * builds one humidity and one temperature adjust object, and each points back to this driver
 * through Driver.
 */
using AltaTix.Interfaces.Interface;
using AltaTix.Devices;
using System.Collections.Generic;

namespace AltaTix.Device
{
    public class HF3ABase_NFC : NfcDeviceBase
    {
        public HF3ABase_NFC() {
            Characteristic = new HF3ACharacteristic_NFC();
        }

        public override IDeviceCharacteristic Characteristic { get; }

        public HF5AFactory Factory { get; set; }
        public HF5AMeasurementData MeasureValues { get; set; }

        public override void InitAdjust() {
            // Humidity comes first, then temperature. Code that selects by position depends on
            // this order.
            Adjust = new List<IAdjust>(new IAdjust[]
            {
                new Hf3aHumiAdjustNfc{
                    Driver = this,
                },
                new Hf3aTempAdjustNfc{
                    Driver = this,
                }
            });
        }
    }
}
