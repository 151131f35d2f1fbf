/*
 * Hides the five inherited Modbus settings from the property grid and fixes EepromUserVersion at 1
 * when an instance is created.
 */
using System.ComponentModel;

namespace AltaTix.Device
{
    public class HF52APowerlessProperties : HF5APowerlessProperties
    {
        /// <summary>
        /// Each override is a plain auto-property with its own backing storage. No accessor logic
        /// from the base class runs when it is read or set.
        /// </summary>
        [Browsable(false)]
        public override ushort ModbusRTUAdress { get; set; }

        [Browsable(false)]
        public override HF5AEnums.ModbusByteOrder ModbusByteOrder { get; set; }

        [Browsable(false)]
        public override HF5AEnums.ModbusBaudrate ModbusBaudrate { get; set; }

        [Browsable(false)]
        public override HF5AEnums.ModbusParityBit ModbusParityBit { get; set; }

        [Browsable(false)]
        public override HF5AEnums.ModbusStopBit ModbusStopBit { get; set; }

        public HF52APowerlessProperties()
        {
            EepromUserVersion = 1;
        }
    }
}
