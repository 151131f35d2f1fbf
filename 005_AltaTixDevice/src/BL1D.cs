namespace AltaTix.Device;

using AltaTix.Interfaces.Interface;
using System.Collections.Generic;

/// <summary>
/// Device driver for BL-1D.
/// </summary>
public class BL1D : HL1Base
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
    public static int Version { get { return 1; } }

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
    public Bl1MultiProperties Properties { get; set; }

    /// <summary>
    /// BL-1D constructor.
    /// </summary>
    public BL1D()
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
