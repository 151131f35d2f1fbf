using AltaTix.Device;
using AltaTix.Enums;
using wDevicePortable.Attributes;
using wDevicePortable.Interfaces;

namespace wDevicePortable.Driver.Status
{
    public class StatusData
    {
        public bool WriteProtected { get; set; }
    }

    /// <summary>Status of a probe: LAN firmware id (5 bytes), firmware version (ushort), RMS online, write protected.</summary>
    [ModbusReadCmd(ModBusCommand.ReadStatus)]
    public class StatusData_HC2A : StatusData, IDeserializeReadAnswer
    {
        public void DeserializeReadAnswer(byte[] data) => WriteProtected = data[8] != 0;
    }
}

namespace wDevicePortable.Driver.Password
{
    /// <summary>Switches the write protection: on (1) or off (0), then the password (10 characters).</summary>
    [ModbusWriteCmd(ModBusCommand.WriteProtection)]
    public abstract class PasswordData : ISerializeWriteParameter
    {
        public string Password { get; set; } = "";

        protected abstract bool Protect { get; }

        public byte[] SerializeWriteParameter() => Record.Bytes(ms =>
        {
            ms.WriteByte(Protect ? (byte)1 : (byte)0);
            ms.Write(Password, 10);
        });
    }

    public class PasswordSet : PasswordData
    {
        protected override bool Protect => true;
    }

    public class PasswordReset : PasswordData
    {
        protected override bool Protect => false;
    }
}

namespace wDevicePortable.Driver.FirmwareUpdate
{
    public class FirmwareUpdateData_Clip
    {
        /// <summary>Command bytes of the STM32 system bootloader (each sent with its complement).</summary>
        public enum STM32BootloaderCmd : byte
        {
            Go = 0x21,
            WriteMemory = 0x31,
            ErasePages = 0x44,
        }
    }
}
