/*
 * Test command that sends one user-chosen CommandNumber with the TestNFC test number and reads
 * back a reply of variable length. The first reply byte goes to ResponseTestNumber, the second
 * gives the length, and that many bytes fill ResponseData.
 */
using System;
using System.IO;
using System.ComponentModel;
using System.ComponentModel.DataAnnotations;
using AltaTix.Device;
using wDevicePortable.Attributes;
using AltaTix.Device.RMS;

namespace AltaTix.Device.Test
{
    [ClassNiceNameAttribute("Test: NFC")]
    public class TestNFC :
        HF5ATestCommands
    {
        [Category("Set Property")]
        public override HF5AEnums.TestCommand TestNumber { get { return HF5AEnums.TestCommand.TestNFC; } }
        /// <summary>
        /// Settable and hidden from the dialog. Both serialize methods set it to 1 before writing
        /// it, so any earlier value is overwritten.
        /// </summary>
        [Category("Set Property"),
        Browsable(false)]
        public override byte ParameterByteCount { get; set; }
        /// <summary>
        /// The one user-editable parameter. The Range attribute limits it to 0 through 234 only
        /// where that attribute is checked; the serialize methods send it as it is.
        /// </summary>
        [Category("Set Property"),
        Browsable(true),
        ReadOnly(false),
        Range(0, 234, ErrorMessage = "Value for {0} must be between {1} and {2}.")]
        public override byte CommandNumber { get; set; } = 0;
        [Category("Response"),
        ReadOnly(true)]
        public byte ResponseTestNumber { get; set; }
        [Category("Response")]
        public byte[] ResponseData { get; set; }

        /// <summary>
        /// Produces the same three bytes as Serialize: test number, count 1, and CommandNumber.
        /// </summary>
        public override void SerializeReadParameter(MemoryStream ms)
        {
            ms.Write((byte)TestNumber);
            ParameterByteCount = sizeof(byte);
            ms.Write(ParameterByteCount);
            ms.Write(CommandNumber);
        }
        public override void Serialize(MemoryStream ms)
        {
            ms.Write((byte)TestNumber);
            ParameterByteCount = sizeof(byte);
            ms.Write(ParameterByteCount);
            ms.Write(CommandNumber);
        }
        /// <summary>
        /// The array length comes from the second byte. For example, a count of 3 reads three more
        /// bytes, and a count of 0 gives an empty array.
        /// </summary>
        public override void DeSerialize(MemoryStream ms)
        {
            ResponseTestNumber = ms.ReadBYTE();
            ResponseByteCount = ms.ReadBYTE();
            ResponseData = new byte[ResponseByteCount];
            for (int i = 0; i < ResponseByteCount; i++)
            {
                ResponseData[i] = ms.ReadBYTE();
            }
        }
    }
}
