/*
 * Test command that sends a flash page address and a page count with the DeleteFlashPage test
 * number. Of the reply, it reads only the two header bytes.
 */
using AltaTix.Device;
using wDevicePortable.Attributes;
using System.ComponentModel;
using System.IO;

namespace AltaTix.Device.Test
{
    [ClassNiceNameAttribute($"Test: Delete flash page")]
    public class TestDeleteFlashPage : HF5ATestCommands
    {
        [Category("Set Property")]
        public override HF5AEnums.TestCommand TestNumber { get { return HF5AEnums.TestCommand.DeleteFlashPage; } }
        /// <summary>
        /// 4 covers the two ushort parameters, FlashPageAddress and NumberOfPages, at two bytes
        /// each.
        /// </summary>
        [Category("Set Property")]
        public override byte ParameterByteCount { get { return 4; } }
        [Category("Set Property")]
        public ushort FlashPageAddress { get; set; }
        [Category("Set Property")]
        public ushort NumberOfPages { get; set; }
        public override void Serialize(MemoryStream ms)
        {
            ms.Write((byte)TestNumber);
            ms.Write(ParameterByteCount);
            ms.Write(FlashPageAddress);
            ms.Write(NumberOfPages);
        }

        /// <summary>
        /// Only the command number and byte count of the reply are taken.
        /// </summary>
        public override void DeSerialize(MemoryStream ms)
        {
            CommandNumber = ms.ReadBYTE();
            ResponseByteCount = ms.ReadBYTE();
        }
    }
}
