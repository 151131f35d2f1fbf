/*
 * Test command that sends one minutes value with the ActivateSimulationValues test number. Of the
 * reply, it keeps only the two header bytes.
 */
using AltaTix.Device;
using wDevicePortable.Attributes;
using System.ComponentModel;
using System.IO;

namespace AltaTix.Device.Test
{
    [ClassNiceNameAttribute($"Test: Activate simulation values")]
    public class TestActivateSimulationValues :
        HF5ATestCommands
    {
        [Category("Set Property")]
        public override HF5AEnums.TestCommand TestNumber { get { return HF5AEnums.TestCommand.ActivateSimulationValues; } }
        [Category("Set Property")]
        public override byte ParameterByteCount { get { return 1; } }
        [Category("Set Property")]
        public byte Minutes { get; set; }

        /// <summary>
        /// The request is three bytes: test number, the parameter count 1, and Minutes. The count
        /// must equal the one parameter byte written after it.
        /// </summary>
        public override void Serialize(MemoryStream ms)
        {
            ms.Write((byte)TestNumber);
            ms.Write(ParameterByteCount);
            ms.Write(Minutes);
        }

        /// <summary>
        /// Only the reply header is read, its command number and byte count. Any bytes after it are
        /// left in the stream.
        /// </summary>
        public override void DeSerialize(MemoryStream ms)
        {
            CommandNumber = ms.ReadBYTE();
            ResponseByteCount = ms.ReadBYTE();
        }
    }
}
