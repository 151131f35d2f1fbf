/*
 * Two command shells. HF5ATest sends whichever command bytes it was built with and carries no
 * payload in either direction, while HF5ATestCommands sends a test number plus a zero byte and
 * reads back a command number and a response byte count.
 */
using System.IO;
using AltaTix.Device;
using System.ComponentModel;

namespace AltaTix.Device
{
    public class HF5ATest : PropertyBase
    {
        private byte[] _readCommand;
        private byte[] _writeCommand;

        /// <summary>
        /// With this constructor, both command arrays stay null.
        /// </summary>
        public HF5ATest() { }
        public HF5ATest(byte[] cmd)
        {
	        _readCommand = cmd;
            _writeCommand = cmd;
        }

        public override byte[] WriteCommand => _writeCommand;

        public override byte[] ReadCommand => _readCommand;

        public override void Serialize(MemoryStream ms)
        {
        }

        public override void DeSerialize(MemoryStream ms)
        {
        }
    }

    public class HF5ATestCommands : PropertyBase
    {
        /// <summary>
        /// Get-only with no initializer, so it holds the enum's default value unless a subclass
        /// overrides it.
        /// </summary>
        [CategoryAttribute("Set Property"), ReadOnly(true)]
        public virtual HF5AEnums.TestCommand TestNumber { get; }
        [CategoryAttribute("Set Property"), ReadOnly(true), Browsable(false)]
        public virtual byte ParameterByteCount { get; set; }

        [CategoryAttribute("Response"), ReadOnly(true), Browsable(false)]
        public virtual byte CommandNumber { get; set; }
        [CategoryAttribute("Response"), ReadOnly(true), Browsable(false)]
        public virtual byte ResponseByteCount { get; set; }

        [Browsable(false)]
        public override byte[] WriteCommand => new byte[] { 0x60, 0x01 };

        [Browsable(false)]
        public override byte[] ReadCommand => new byte[] { 0x60, 0x01 };

        public override void Serialize(MemoryStream ms)
        {
            ms.Write((byte)TestNumber);
            // A literal zero byte always follows the test number.
            ms.Write((byte)0);
        }
        public override void DeSerialize(MemoryStream ms)
        {
            // The response holds the command number byte first, then the response byte count.
            CommandNumber = ms.ReadBYTE();
            ResponseByteCount = ms.ReadBYTE();
        }
    }
}
