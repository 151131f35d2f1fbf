/*
 * NFC driver for the TF5A-2L that forwards name, version and firmware id from TF52A_USB, so both
 * transports report the same identity. The constructor selects NfcTiming2L, and InitAdjust
 * installs a single Hf3aTempAdjustNfc bound to this driver.
 */
using System.Collections.Generic;
using AltaTix.Device.TF5A;

namespace AltaTix.Device.TF5A;

/// <summary>
/// Represents the NFC implementation of the TF52A device.
/// </summary>
public class TF52A_NFC : HF3ABase_NFC
{
    #region Device Name and Version

    public static string DeviceName => TF52A_USB.DeviceName;
    public static int Version => TF52A_USB.Version;
    public static int FirmwareId => TF52A_USB.FirmwareId;

    #endregion Device Name and Version

    public TF52AProperties Properties { get; set; }

    #region Public Constructors

    public TF52A_NFC()
    {
        Timing = new NfcTiming2L();
    }
    #endregion Public Constructors

    public override void InitAdjust()
    {
        Adjust = new List<Interfaces.Interface.IAdjust>
        {
            new Hf3aTempAdjustNfc {Driver = this}
        };
    }
}
