/*
 * Wraps an object that can serialize its own write parameters so it can be sent as a write-only
 * device property. The constructor reads the object's Modbus write-command attribute once and
 * keeps its command number as a one-byte write command. Each later Serialize call appends the
 * bytes the wrapped object returns. The write timeout offset is whatever ReceiveTimeout holds.
 */
using System.IO;
using AltaTix.Device;
using AltaTix.Interfaces.Interface;
using wDevicePortable.Attributes;
using wDevicePortable.Interfaces;

namespace AltaTix.Devices.Adapter;

// ReSharper disable once InconsistentNaming
/// <summary>
///     Adapter for generic rmsDevice write only Objects.
/// </summary>
public class RmsDeviceWriteOnlyAdapter<T> : WriteOnlyPropertyBase where T : ISerializeWriteParameter
{
    /// <summary>
    /// Exposed as WriteObject and asked for a fresh payload on every Serialize call.
    /// </summary>
    private readonly T _RmsDeviceObject;

    public override object WriteObject => _RmsDeviceObject;

    public override byte[] WriteCommand { get; }


    /// <summary>
    /// Antwortzeit, typischerweise einige 100ms.
    /// </summary>
    public int ReceiveTimeout { get; set; }

    public RmsDeviceWriteOnlyAdapter(T rmsDeviceObject)
    {
        _RmsDeviceObject = rmsDeviceObject;
        var command = (byte)AttributeHelper.GetObjAttribute<ModbusWriteCmdAttribute>(rmsDeviceObject).Command;
        WriteCommand = new[] { command };
    }

    public override int GetTimeoutOffset() => ReceiveTimeout;

    public override void Serialize(MemoryStream data)
    {
        var payload = _RmsDeviceObject.SerializeWriteParameter();
        data.Write(payload);
    }
}
