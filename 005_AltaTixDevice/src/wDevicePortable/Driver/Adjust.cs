// The adjust records of the RMS probes: the same records as the NFC adjust commands of 005
// (AltaTix.Devices.ZalroTro.CommandBase), sent with their Modbus commands.
using AltaTix.Device;
using AltaTix.Devices.ZalroTro.CommandBase;
using AltaTix.Enums;
using AltaTix.Interfaces.Enums;
using wDevicePortable.Attributes;
using wDevicePortable.Interfaces;

namespace wDevicePortable.Driver.AdjustInfo
{
    /// <summary>Humidity adjust information: the temperature record asked for with the humidity value type.</summary>
    public class AdjustInfoDataHumi_Probe : AdjustInfoDataTemp_Probe
    {
        /// <summary>
        /// The only member that differs from the temperature record; the read command, its
        /// parameter and the parsing are all inherited.
        /// </summary>
        public override MeasurePointType ValueType => MeasurePointType.Humi;
    }

    /// <summary>Humidity adjust information of an HF3A: the acquired points carry their temperature.</summary>
    public class AdjustInfoDataHumiWithTemp_Probe : AdjustInfoDataHumi_Probe
    {
        /// <summary>
        /// Parses into a separate HF3AAdjustInfoHumiWithTemp because its acquired points carry
        /// their temperature, then copies the ten fields onto this object so callers read the same
        /// properties as for the other adjust records.
        /// </summary>
        protected override void ParseAnswer(byte[] data, int offset = 0)
        {
            var info = new HF3AAdjustInfoHumiWithTemp();
            // Position = offset skips that many leading bytes of the answer; DeserializeReadAnswer
            // passes the default 0.
            info.DeSerialize(new MemoryStream(data) { Position = offset });
            (MaxAcquireCount, FactoryAdjustCount, Factor, FactoryAdjustDate, FactoryAdjustRefs) =
                (info.MaxAcquireCount, info.FactoryAdjustCount, info.Factor, info.FactoryAdjustDate, info.FactoryAdjustRefs);
            (UserAdjustCount, UserAdjustDate, UserAdjustRefs, AcquiredCount, Acquired) =
                (info.UserAdjustCount, info.UserAdjustDate, info.UserAdjustRefs, info.AcquiredCount, info.Acquired);
        }
    }

    /// <summary>Temperature adjust information.</summary>
    [ModbusReadCmd(ModBusCommand.ReadAdjustInfo)]
    public class AdjustInfoDataTemp_Probe : HF3AAdjustInfoTemp, IDeserializeReadAnswer, ISerializeReadParameter
    {
        /// <summary>
        /// ParseAnswer is virtual, so for the humidity-with-temperature subclass this reaches its
        /// override, and one entry point serves all three adjust info classes.
        /// </summary>
        public void DeserializeReadAnswer(byte[] data) => ParseAnswer(data);

        /// <summary>
        /// The inherited stream overload of SerializeReadParameter writes into a new MemoryStream;
        /// Record.Bytes returns those bytes as the read command's parameter.
        /// </summary>
        public byte[] SerializeReadParameter() => Record.Bytes(SerializeReadParameter);
    }
}

namespace wDevicePortable.Driver.AcquireUser
{
    /// <summary>
    /// Each write class below pairs an inherited record with the Modbus command named in its
    /// attribute.
    /// </summary>
    [ModbusWriteCmd(ModBusCommand.Acquire)]
    public class AcquireDataUserHumiDirect_Probe : HF3AAcquireUserHumiDirect, ISerializeWriteParameter
    {
        /// <summary>
        /// Record.Bytes runs the inherited Serialize on a new MemoryStream, so the command carries
        /// exactly the bytes that record writes.
        /// </summary>
        public byte[] SerializeWriteParameter() => Record.Bytes(Serialize);
    }

    [ModbusWriteCmd(ModBusCommand.Acquire)]
    public class AcquireDataUserTempDirect_Probe : HF3AAcquireUserTempDirect, ISerializeWriteParameter
    {
        public byte[] SerializeWriteParameter() => Record.Bytes(Serialize);
    }
}

namespace wDevicePortable.Driver.AdjustUser
{
    [ModbusWriteCmd(ModBusCommand.Adjust)]
    public class AdjustDataUserHumi_Probe : HF3AAdjustUserHumi, ISerializeWriteParameter
    {
        public byte[] SerializeWriteParameter() => Record.Bytes(Serialize);
    }

    [ModbusWriteCmd(ModBusCommand.Adjust)]
    public class AdjustDataUserTemp_Probe : HF3AAdjustUserTemp, ISerializeWriteParameter
    {
        public byte[] SerializeWriteParameter() => Record.Bytes(Serialize);
    }
}

namespace wDevicePortable.Driver.ResetAdjustUser
{
    /// <summary>
    /// ResetAdjust uses the same serialize-and-collect pattern for both value types.
    /// </summary>
    [ModbusWriteCmd(ModBusCommand.ResetAdjust)]
    public class ResetAdjustDataUserHumi_Probe : HF3AResetAdjustUserHumi, ISerializeWriteParameter
    {
        public byte[] SerializeWriteParameter() => Record.Bytes(Serialize);
    }

    [ModbusWriteCmd(ModBusCommand.ResetAdjust)]
    public class ResetAdjustDataUserTemp_Probe : HF3AResetAdjustUserTemp, ISerializeWriteParameter
    {
        public byte[] SerializeWriteParameter() => Record.Bytes(Serialize);
    }
}

namespace wDevicePortable.Driver.DeleteAcquiredUser
{
    /// <summary>
    /// The inherited Serialize output, unchanged, is the DeleteAcquired parameter.
    /// </summary>
    [ModbusWriteCmd(ModBusCommand.DeleteAcquired)]
    public class DeleteAcquiredDataUserHumi_Probe : HF3ADeleteAcquiredUserHumi, ISerializeWriteParameter
    {
        public byte[] SerializeWriteParameter() => Record.Bytes(Serialize);
    }

    [ModbusWriteCmd(ModBusCommand.DeleteAcquired)]
    public class DeleteAcquiredDataUserTemp_Probe : HF3ADeleteAcquiredUserTemp, ISerializeWriteParameter
    {
        public byte[] SerializeWriteParameter() => Record.Bytes(Serialize);
    }
}
