/*
 * Reads a device's identity in three request/response parts; the ASCII commands at index 0, 1 and
 * 2 fetch name, version and controller serial. A caller selects a part with SetReadPart, sends
 * ReadCommand, then passes the reply to DeSerialize, which stores it in the property matching the
 * same index.
 */
using System;
using System.Linq;
using System.Text;
using AltaTix.Interfaces.Interface;

namespace AltaTix.Device
{
    public class HG2Identify : ReadOnlyPropertyBase
    {
        private string[] _ReadCommands = new[]
        {
            "Name?",
            "Version?",
            "ControllerSerial?"
        };

        /// <summary>
        /// Shared by GetReadCommand and DeSerialize, so SetReadPart must be called before both for
        /// each part.
        /// </summary>
        private int _ReadPartIndex;

        public string Name { get; set; } = "";
        public string Version { get; set; } = "";
        public int Serial { get; set; }

        public override byte[] ReadCommand => GetReadCommand();

        public override void SetReadPart(int index) 
        {
            _ReadPartIndex = index;
        }

        /// <summary>
        /// Three, one per command, so valid part indexes run from 0 to 2.
        /// </summary>
        public override int ReadPartsCount=>_ReadCommands.Length;

        private byte[] GetReadCommand()
        {
            // An index outside 0..2 throws IndexOutOfRangeException here.
            return Encoding.ASCII.GetBytes(_ReadCommands[_ReadPartIndex]);
        }

        public override void DeSerialize(System.IO.MemoryStream data)
        {
            var str = Encoding.ASCII.GetString(data.ToArray());
            if (!string.IsNullOrEmpty(str))
            {
                // Removes every trailing carriage return, but a trailing line feed would remain.
                str = str.TrimEnd('\r');
            }
            // Replies arriving while the index is outside 0..2 are decoded and then ignored.
            if (_ReadPartIndex == 0)
            {
                Name = str;
            }
            else if (_ReadPartIndex == 1)
            {
                Version = str;
            }
            else if (_ReadPartIndex == 2)
            {
                // int.Parse throws on an empty or non-numeric reply; for example, "12345\r" is
                // trimmed to "12345" and stored as 12345.
                Serial = int.Parse(str);
            }
        }
    }
}
