/*
 * Reads one status byte from the probe with command bytes 0x12 0x01 and stores it in UpdateState.
 */
namespace AltaTix.Devices;


using AltaTix.Device;
using System.IO;

public class RmsProbeInitFirmwareUpdate : ReadOnlyPropertyBase
{
    [System.ComponentModel.Category("Update")]
    public byte UpdateState { get; set; }

    
    // 0x1201
    public override byte[] ReadCommand
    {
        get { return [0x12, 0x01]; }
    }

    public override void DeSerialize(MemoryStream ms)
    {
        this.UpdateState = ms.ReadBYTE();
    }
}
