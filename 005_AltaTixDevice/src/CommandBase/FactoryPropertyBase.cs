/*
 * Holds a device's manufacturing record as grouped properties and converts it to and from a byte
 * stream. DeSerialize and Serialize walk the same thirteen fields in the same order, so that order
 * alone defines the layout on the wire. The read and write command bytes tell the property
 * framework which request fetches the record and which one stores it.
 */
using System.ComponentModel;
using System.IO;
using wDevicePortable;
using wDevicePortable.Attributes;

namespace AltaTix.Device.CommandBase
{
  [ClassNiceName("Factory properties")]
  public abstract class FactoryPropertyBase : PropertyBase
  {
    [Category("MFG")]
    public byte DeviceId { get; set; }
    [Category("MFG")]
    public ushort PCBNumber { get; set; }
    [Category("MFG")]
    public ushort PCBVersion { get; set; }
    [Category("MFG")]
    public uint Serial { get; set; }
    [Category("MFG")]
    public byte RPCId { get; set; }
    [Category("MFG")]
    public DateTime RPCDate { get; set; }
    [Category("MFG")]
    public byte ProdId { get; set; }
    [Category("MFG")]
    public DateTime ProdDate { get; set; }
    [Category("MFG")]
    public byte AdjustId { get; set; }
    [Category("MFG")]
    public DateTime AdjustDate { get; set; }
    [Category("MFG")]
    public ulong ManufacturerNumber { get; set; }
    [Category("MFG")]
    public bool DisplayAvailable { get; set; }
    [Category("MFG")]
    public bool RS485Available { get; set; }

    [Browsable(false)]
    public override byte[] ReadCommand { get { return [ 9, 1 ]; } }

    [Browsable(false)]
    public override byte[] WriteCommand { get { return [ 10, 1 ]; } }

    /// <summary>
    /// Fields are read strictly in declaration order, and each stream helper decides how many bytes
    /// its field takes. Reordering any line here or in Serialize shifts every later field and
    /// garbles the record.
    /// </summary>
    public override void DeSerialize(MemoryStream ms)
    {
      DeviceId = ms.ReadBYTE();
      PCBNumber = ms.ReadUShort();
      PCBVersion = ms.ReadUShort();
      Serial = ms.ReadUInt();
      RPCId = ms.ReadBYTE();
      RPCDate = ms.ReadDateTime();
      ProdId = ms.ReadBYTE();
      ProdDate = ms.ReadDateTime();
      AdjustId = ms.ReadBYTE();
      AdjustDate = ms.ReadDateTime();
      ManufacturerNumber = ms.ReadULong();
      DisplayAvailable = ms.ReadBool();
      RS485Available = ms.ReadBool();
    }

    /// <summary>
    /// Must mirror DeSerialize field for field, so that a record read from the device can be
    /// written back with the same layout.
    /// </summary>
    public override void Serialize(MemoryStream ms)
    {
      ms.Write(DeviceId);
      ms.Write(PCBNumber);
      ms.Write(PCBVersion);
      ms.Write(Serial);
      ms.Write(RPCId);
      ms.Write(RPCDate);
      ms.Write(ProdId);
      ms.Write(ProdDate);
      ms.Write(AdjustId);
      ms.Write(AdjustDate);
      ms.Write(ManufacturerNumber);
      ms.Write(DisplayAvailable);
      ms.Write(RS485Available);
    }
  }
}
