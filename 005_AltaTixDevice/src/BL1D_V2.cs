namespace AltaTix.Device;

using AltaTix.Interfaces.Interface;
using System.Collections.Generic;

/// <summary>
/// Device driver for BL-1D Version 2.
/// </summary>
public class BL1D_V2 : HL1Base
{
    /// <summary>
    /// Readonly property DeviceName.
    /// Returns the device name.
    /// </summary>
    public static string DeviceName { get { return "BL-1D"; } }

    /// <summary>
    /// Readonly property Version.
    /// Returns the driver version.
    /// </summary>
    public static int Version { get { return 2; } }

    /// <summary>
    /// Readonly property FirmwareId.
    /// Returns the firmware identifier.
    /// </summary>
    public static int FirmwareId { get { return 1008; } }

    /// <summary>
    /// Readonly property PortTypes. 
    /// Return supported port type(s).
    /// </summary>
    public static string PortTypes { get { return "USB"; } }

    /// <summary>
    /// Readonly property IxlaViaId.
    /// Returns the device model identifier as it reads from the device.
    /// </summary>
    public static string IxlaViaId { get { return "A2"; } }

    /// <summary>
    /// Readonly property IxlaViaMinVersion.
    /// Returns the minimum device firmware supported.
    /// </summary>
    public static int IxlaViaMinVersion { get { return 257; } }


    /// <summary>
    /// Gets or sets the logging.
    /// </summary>
    /// <value>
    /// The logging.
    /// </value>
    public BL1Logging Logging { get; set; }

    /// <summary>
    /// Gets or sets the properties.
    /// </summary>
    /// <value>
    /// The properties.
    /// </value>
    public Bl1MultiPropertiesV2 Properties { get; set; }

    /// <summary>
    /// BL-1D V2 constructor.
    /// </summary>
    public BL1D_V2()
    {
    }

    /// <summary>
    /// Initiate the IAdjust interface.
    /// Call it after type instantiation and before starting the driver.
    /// </summary>
    public override void InitAdjust()
    {
        Adjust = new List<IAdjust>
            {
                new AzHumiAdjust() {Driver = this}
            };
    }
}
