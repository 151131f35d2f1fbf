/*
 * USB driver for the TF5A-2L that fixes the identity values the NFC and powerless variants
 * forward: name TF5A-2L, version 16 and firmware id 37. Its InitAdjust installs one HcdTempAdjust
 * bound to this driver.
 */
namespace AltaTix.Device.TF5A;

using System.Collections.Generic;
using AltaTix.Interfaces.Interface;
using RMS;
using wDevicePortable.Driver.Properties;

/// <summary>
/// Represents the USB implementation of the TF52A device.
/// </summary>
public class TF52A_USB : HF3ABase_USB
{
    #region Device Name and Version

    public static string DeviceName => "TF5A-2L";
    public static int Version => 16;
    public static int FirmwareId => 37;

    #endregion Device Name and Version


    public RmsDevicePropertyAdapter<PropertiesData_TF52A> Properties { get; set; }

    public override void InitAdjust()
    {
        Adjust = new List<IAdjust>
        {
            new HcdTempAdjust {Driver = this}
        };
    }
}
