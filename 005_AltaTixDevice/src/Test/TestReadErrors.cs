/*
 * Test command that sends the ReadErrors test number with no parameters and decodes a fixed
 * ten-byte reply. The reply is four single bytes and then three two-byte error words, and each
 * word is shown as hex text.
 */
using AltaTix.Device;
using wDevicePortable.Attributes;
using System.ComponentModel;
using System.IO;

namespace AltaTix.Device.Test
{
    [ClassNiceNameAttribute($"Test: Read errors")]
    public class TestReadErrors : HF5ATestCommands
    {
        [Category("Set Property")]
        public override HF5AEnums.TestCommand TestNumber { get { return HF5AEnums.TestCommand.ReadErrors; } }
        /// <summary>
        /// Zero parameters, so the request is only the test number and this count byte.
        /// </summary>
        [Category("Set Property")]
        public override byte ParameterByteCount { get { return 0; } }

        [Category("Response"),
        ReadOnly(true)]
        public override byte CommandNumber { get; set; }
        [Category("Response"),
        ReadOnly(true)]
        public override byte ResponseByteCount { get; set; }
        [Category("Response"),
        ReadOnly(true)]
        public byte SimulationError { get; set; }
        [Category("Response"),
        ReadOnly(true)]
        public byte Alarms { get; set; }
        [Category("Response"),
        ReadOnly(true)]
        public string? OutputErrors { get; set; }
        [Category("Response"),
        ReadOnly(true)]
        public string? ProbeErrors { get; set; }
        [Category("Response"),
        ReadOnly(true)]
        public string? DacErrors { get; set; }
        /// <summary>
        /// Writes the two-byte request. No parameter bytes follow, because the count is 0.
        /// </summary>
        public override void SerializeReadParameter(MemoryStream ms)
        {
            ms.Write((byte)TestNumber);
            ms.Write(ParameterByteCount);
        }

        /// <summary>
        /// The reply layout is fixed. ResponseByteCount is stored but not used to size the reads.
        /// </summary>
        public override void DeSerialize(MemoryStream ms)
        {
            CommandNumber = ms.ReadBYTE();
            ResponseByteCount = ms.ReadBYTE();
            SimulationError = ms.ReadBYTE();
            Alarms = ms.ReadBYTE();
            // "X2" pads to at least two hex digits, so 5 becomes "0x05", 0x1234 becomes "0x1234",
            // and 0x0100 becomes "0x100".
            OutputErrors = "0x" + ms.ReadUShort().ToString("X2");
            ProbeErrors = "0x" + ms.ReadUShort().ToString("X2");
            DacErrors = "0x" + ms.ReadUShort().ToString("X2");
        }
    }
}
