/*
 * Read-only counterpart of the property adapter. It takes the Modbus read command from an
 * attribute on the wrapped object and adds request parameters only when the object supports them.
 * It then passes the remaining response bytes to the object to decode.
 */
using wDevicePortable.Attributes;
using wDevicePortable.Driver;
using wDevicePortable;
using wDevicePortable.Interfaces;

namespace AltaTix.Device.RMS
{
  public class RmsDeviceReadOnlyAdapter<T> : ReadOnlyPropertyBase where T : IDeserializeReadAnswer
  {
    private T _RmsDeviceObject;

    public override object ReadObject
    {
      get
      {
        return _RmsDeviceObject;
      }
    }

    public override byte[] ReadCommand { get; }

    public RmsDeviceReadOnlyAdapter(T rmsDeviceObject)
    {
      _RmsDeviceObject = rmsDeviceObject;

      var cmdAttr = AttributeHelper.GetObjAttribute<ModbusReadCmdAttribute>(rmsDeviceObject);
      byte command = (byte)cmdAttr.Command;
      ReadCommand = [command];
    }

    public override void SerializeReadParameter(MemoryStream data)
    {
      // Objects without ISerializeReadParameter send the command with no parameter bytes.
      if (_RmsDeviceObject is ISerializeReadParameter serializeReadObj)
      {
        var serialize = serializeReadObj.SerializeReadParameter();
        data.Write(serialize);
      }
    }

    public override void DeSerialize(MemoryStream data)
    {
      byte[] arr = data.ReadByteArray(data.Length - data.Position);
      _RmsDeviceObject.DeserializeReadAnswer(arr);
    }
  }
}
