/*
 * Holds the manufacturing record of the device. Most fields are inherited. The six declared here
 * are end test, cable length, flags, sensor type and driver version. DeSerialize and Serialize
 * handle the same fields in the same order, so a record read and written back keeps its byte
 * layout.
 */
using System;
using System.ComponentModel;
using AltaTix.Device.CommandBase;

namespace AltaTix.Device
{
    [DisplayName("HF3A Factory Data")]
    public class HF3AFactory : FactoryPropertyBase
    {
        [Category("MFG")]
        public byte EndtestId { get; set; }

        [Category("MFG")]
        public DateTime EndtestDate { get; set; }

        [Category("MFG")]
        public ushort CableLength { get; set; }

        [Category("MFG")]
        public byte Flags { get; set; }

        [Category("MFG")]
        public byte SensorType { get; set; }

        [Category("MFG")]
        public ushort DriverVersion { get; set; }

        /// <summary>
        /// The read order is the binary layout. A new field has to go at the same position here and
        /// in Serialize.
        /// </summary>
        public override void DeSerialize(System.IO.MemoryStream ms)
        {
            DeviceId = ms.ReadBYTE();  
            PCBNumber = ms.ReadUShort();
            PCBVersion = ms.ReadUShort();
            Serial = ms.ReadUInt();
            RPCId = ms.ReadBYTE(); 
            RPCDate = ms.ReadDateTime(); 
            ProdId = ms.ReadBYTE(); 
            ProdDate = ms.ReadDateTime();
            AdjustId = ms.ReadBYTE(); 
            AdjustDate = ms.ReadDateTime();
            // The end-test fields come after the adjust fields, in the same block pattern: one ID
            // byte followed by a date.
            EndtestId = ms.ReadBYTE();
            EndtestDate = ms.ReadDateTime();
            ManufacturerNumber = ms.ReadULong();
            DisplayAvailable = ms.ReadBool();
            RS485Available = ms.ReadBool();
            // The HF3A-specific tail follows the two availability flags: cable length, flags,
            // sensor type, then driver version.
            CableLength = ms.ReadUShort();
            Flags = ms.ReadBYTE();
            SensorType = ms.ReadBYTE();
            DriverVersion = ms.ReadUShort();
        }

        /// <summary>
        /// Must mirror DeSerialize field for field. A mismatch shifts every later field in the
        /// written record.
        /// </summary>
        public override void Serialize(System.IO.MemoryStream ms)
        {
            ms.Write(DeviceId);
            ms.Write(PCBNumber);
            ms.Write(PCBVersion);
            ms.Write(Serial);
            ms.Write(RPCId);
            ms.Write(RPCDate);
            ms.Write(ProdId);
            ms.Write(ProdDate);
            ms.Write(AdjustId);
            ms.Write(AdjustDate);
            ms.Write(EndtestId);
            ms.Write(EndtestDate);
            ms.Write(ManufacturerNumber);
            ms.Write(DisplayAvailable);
            ms.Write(RS485Available);
            ms.Write(CableLength);
            ms.Write(Flags);
            ms.Write(SensorType);
            ms.Write(DriverVersion);
        }
    }
}
