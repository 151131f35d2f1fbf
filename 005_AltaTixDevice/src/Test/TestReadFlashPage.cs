/*
 * Test command that asks for one flash page by level and address, then reads back a byte block
 * whose length the reply states. The block is kept as raw bytes and as upper-case display text.
 */
using System.ComponentModel;
using System.IO;
using AltaTix.Device;
using wDevicePortable.Attributes;

namespace AltaTix.Device.Test
{
    [ClassNiceNameAttribute("Test: Read flash page")]
    public class TestReadFlashPage : HF5ATestCommands
    {
        [Category("Set Property")]
        public override HF5AEnums.TestCommand TestNumber { get { return HF5AEnums.TestCommand.ReadFlashPage; } }
        /// <summary>
        /// 3 covers the one-byte PageLevel plus the two-byte FlashPageAddress.
        /// </summary>
        [Category("Set Property")]
        public override byte ParameterByteCount { get { return 3; } }
        [Category("Set Property")]
        public HF5AEnums.TestPageLevel PageLevel { get; set; }
        [Category("Set Property")]
        public ushort FlashPageAddress { get; set; }

        [Category("Response"),
        ReadOnly(true)]
        public override byte CommandNumber { get; set; }
        [Category("Response"),
        ReadOnly(true)]
        public override byte ResponseByteCount { get; set; }
        [Category("Response"),
        ReadOnly(true)]
        public byte[] Data { get; set; }
        [Category("Response")]
        public string DataHexString { get; set; }

        /// <summary>
        /// Produces the same four bytes as Serialize: test number, count, page level, and address.
        /// </summary>
        public override void SerializeReadParameter(MemoryStream ms)
        {
            ms.Write((byte)TestNumber);
            ms.Write(ParameterByteCount);
            ms.Write((byte)PageLevel);
            ms.Write(FlashPageAddress);
        }
        public override void Serialize(MemoryStream ms)
        {
            ms.Write((byte)TestNumber);
            ms.Write(ParameterByteCount);
            ms.Write((byte)PageLevel);
            ms.Write(FlashPageAddress);
        }

        /// <summary>
        /// The first two reply bytes fill the read-only CommandNumber and ResponseByteCount. The
        /// count then sizes Data, so a count of 0 gives an empty array and empty text.
        /// </summary>
        public override void DeSerialize(MemoryStream ms)
        {
            CommandNumber = ms.ReadBYTE();
            ResponseByteCount = ms.ReadBYTE();
            Data = new byte[ResponseByteCount];
            for (int i = 0; i < ResponseByteCount; i++)
            {
                Data[i] = ms.ReadBYTE();
            }
            // The text built from Data by the two StringHelper calls is upper-cased and stored for
            // display beside the raw bytes.
            var dataHexString = StringHelper.ByteArrayToString(Data);
            DataHexString = StringHelper.InsertWhitespace(dataHexString).ToUpper();
        }
    }
}
