/*
 * NFC driver for the TF5A. It takes its device name, version and firmware id from TF5A_USB, so
 * both drivers report the same identity, and it installs a single NFC temperature adjustment whose
 * Driver is this instance.
 */
using System.Collections.Generic;

using AltaTix.Interfaces.Interface;

namespace AltaTix.Device.TF5A
{
 public class TF5A_NFC:
     HF3ABase_NFC
 {
     public static string DeviceName { get { return TF5A_USB.DeviceName; } }
     public static int Version { get { return TF5A_USB.Version; } }
     public static int FirmwareId { get { return TF5A_USB.FirmwareId; } }
     public TF5AProperties Properties { get; set; }
     public override void InitAdjust()
     {
         Adjust = new List<IAdjust>()
            {   new Hf3aTempAdjustNfc() {Driver = this }
            };
     }
 }
}
