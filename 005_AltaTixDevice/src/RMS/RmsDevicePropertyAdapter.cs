/*
 * Wraps a read/write object so the property framework can send it as a pair of Modbus commands.
 * The constructor takes the read and write command codes from attributes on the wrapped object.
 * DeSerialize hands the rest of the response to the object; for objects that describe transmitter
 * interfaces, it also builds the list of categories to hide.
 */
using wDevicePortable.Attributes;
using wDevicePortable.Driver;
using wDevicePortable;
using wDevicePortable.Driver.Properties;
using wDevicePortable.Interfaces;

namespace AltaTix.Device.RMS
{
  public class RmsDevicePropertyAdapter<T> : PropertyBase where T : IDeserializeReadAnswer, ISerializeWriteParameter
  {
    private T _WDeviceObject;

    public override object ReadObject
    {
      get
      {
        return _WDeviceObject;
      }
    }

    public override object WriteObject
    {
      get
      {
        return _WDeviceObject;
      }
    }

    public override byte[] ReadCommand { get; }

    public override byte[] WriteCommand { get; }

    public RmsDevicePropertyAdapter(T wDeviceObject)
    {
      _WDeviceObject = wDeviceObject;
      // The command value is cast to a byte, so only its low eight bits reach ReadCommand; the
      // write command below is handled the same way.
      var readCmdAttr = AttributeHelper.GetObjAttribute<ModbusReadCmdAttribute>(wDeviceObject);
      byte command = (byte)readCmdAttr.Command;
      ReadCommand = [command];

      var writeCmdAttr = AttributeHelper.GetObjAttribute<ModbusWriteCmdAttribute>(wDeviceObject);
      command = (byte)writeCmdAttr.Command;
      WriteCommand = [command];
    }

    public override void DeSerialize(MemoryStream data)
    {
      byte[] arr = data.ReadByteArray(data.Length - data.Position);
      _WDeviceObject.DeserializeReadAnswer(arr);

      if (_WDeviceObject is IPropertiesData_TransmitterInterfaceInfo transmitterInterfaceInfo)
      {
        string hideDisplaySettings = transmitterInterfaceInfo.DisplayAvailable ? "" : "Display,";
        string hideRS485Settings = transmitterInterfaceInfo.RS485Available ? "" : "RS485 Settings,";
        // Example: with a display present and RS485 absent this gives "RS485 Settings,". With both
        // absent it gives "Display,RS485 Settings,", and with both present it gives an empty
        // string.
        HiddenCategories = $"{hideDisplaySettings}{hideRS485Settings}";
      }
    }

    public override void Serialize(MemoryStream data)
    {
      var write = _WDeviceObject.SerializeWriteParameter();
      data.Write(write);
    }
  }
}
