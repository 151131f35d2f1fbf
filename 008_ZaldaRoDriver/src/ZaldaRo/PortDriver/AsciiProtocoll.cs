/*
 * Builds and parses framed text messages of the form '{', device id, two-digit address, command,
 * an optional space and data, one checksum character and a carriage return, with an optional '|'
 * prefix on sent messages. WriteMessage frames through AssembleWriteString and CheckSum using the
 * DeviceID, DeviceAddress and Slave fields. ReadMessage scans for '{', collects bytes up to the
 * carriage return, verifies the checksum and splits the fields into a Response whose Status
 * reports the outcome.
 */
using System;
using System.Collections.Generic;
using System.Text;
using wDevicePortable.PortDriver;

namespace ZaldaRo.PortDriver
{
    public class AsciiProtocoll
    {
        public class Response
        {
            public char ID { get; set; }
            public int Address { get; set; }
            public string Command { get; set; }
            public string Data { get; set; }
            public AsciiProtocoll.Code Status { get; set; }
        }

        public enum Code
        {
            OK = 0,
            Timeout = 100,
            CouldNotConnect = 101,
            DataError = 102,
            CrcError = 103,
            UnknownError = 104,
        }

        /// <summary>
        /// Tranceiver type
        /// </summary>
        internal char DeviceID;

        /// <summary>
        /// Tranceiver address
        /// </summary>
        internal int DeviceAddress;

        /// <summary>
        /// Use pipe '|' character prefix
        /// </summary>
        internal bool Slave;

        /// <summary>
        /// ISO-8859-1 maps each byte 0 to 255 to the character with the same code, so framing bytes
        /// and checksum characters convert between bytes and text unchanged.
        /// </summary>
        public static readonly Encoding ENC = Encoding.GetEncoding("ISO-8859-1");

        public AsciiProtocoll(char devId, int devAddr, bool slave)
        {
            DeviceID = devId;
            DeviceAddress = devAddr;
            Slave = slave;
        }

        internal AsciiProtocoll.Code WriteMessage(int hnd, string cmd, string dataString)
        {
            string cmdString = AssembleWriteString(cmd, dataString);
            byte[] bytes = ENC.GetBytes(cmdString);

            Port.Write(hnd, bytes);

            // OK is returned without inspecting any result from Port.Write.
            return AsciiProtocoll.Code.OK;
        }

        internal AsciiProtocoll.Response ReadMessage(int hnd, int timeout)
        {
            AsciiProtocoll.Response response = new AsciiProtocoll.Response() { Status = AsciiProtocoll.Code.UnknownError };
            byte START = (byte)'{';
            byte STOP = (byte)'\r';
            byte[] read = new byte[1];
            // The first loop discards bytes until '{' arrives, with the timeout measured over the
            // whole search.
            int start = System.Environment.TickCount;

            // eat all until START char is found
            do
            {
                if (Port.Read(hnd, ref read, timeout) == 1) // read 1 byte at a time
                    if (read[0] == START)
                        break;
            }
            while (!Ticks.TimedOut(start, timeout));

            if (read[0] == START)
            {
                List<byte> responseBytes = new List<byte>();

                responseBytes.Add(read[0]);

                start = System.Environment.TickCount;

                do
                {
                    if (Port.Read(hnd, ref read, timeout) != 1) // read 1 byte at a time
                        break;

                    // Restarting the clock after each byte turns the timeout into a limit on the
                    // gap between bytes, so a long message does not time out while data keeps
                    // arriving; a single read that does not return one byte also ends the message.
                    start = System.Environment.TickCount; // reset start to produce unique timeouts

                    responseBytes.Add(read[0]);

                    if (read[0] == STOP)
                        break;
                }
                while (!Ticks.TimedOut(start, timeout));

                if (responseBytes.Contains(START) && responseBytes.Contains(STOP)) // complete responses only
                {
                    int lastStart = responseBytes.LastIndexOf(START);

                    if (lastStart > 0) // remove start of corrupted responses
                        responseBytes.RemoveRange(0, lastStart);

                    int lastStop = responseBytes.LastIndexOf(STOP);

                    if (lastStop != responseBytes.Count - 1) // remove end of corrupted responses
                        responseBytes.RemoveRange(lastStop, responseBytes.Count - lastStop);

                    if ((responseBytes.Count > 0) && (responseBytes[0] == START) && (responseBytes[responseBytes.Count - 1] == STOP)) // complete responses only
                    {
                        // calc. checksum
                        string respString = "";

                        // The checksummed text excludes the last two bytes, the checksum character
                        // and the carriage return, which matches how AssembleWriteString computes
                        // it before appending both.
                        respString = ENC.GetString(responseBytes.ToArray(), 0, responseBytes.Count - 2);
                        char respChCk = (char)responseBytes[responseBytes.Count - 2];
                        char chCk = CheckSum(respString);

                        if ((respChCk == chCk) || (respChCk == '}')) // there is no checksum?
                        {
                            // The fixed layout puts the id at index 1, the address at indexes 2
                            // and 3, a three-character command at 4 to 6 and trimmed data from 7
                            // on.
                            response.ID = respString[1];
                            response.Address = SafeParseResponseAddr(respString.Substring(2, 2));
                            response.Command = respString.Substring(4, 3);
                            response.Data = respString.Substring(7).Trim();
                            response.Status = AsciiProtocoll.Code.OK;
                        }
                        else
                        {
                            response.Status = AsciiProtocoll.Code.CrcError;
                        }
                    }
                    else
                        response.Status = AsciiProtocoll.Code.DataError; // stop char found but has not start char, or last char ist not stop char
                }
                else
                    response.Status = AsciiProtocoll.Code.Timeout; // not enough data
            }
            else
                response.Status = AsciiProtocoll.Code.Timeout; // no data

            return response;
        }

        public char CheckSum(string data)
        {
            // Empty input yields '}', the same character ReadMessage accepts in place of a
            // checksum.
            if (string.IsNullOrEmpty(data))
                return '}';

            byte ckSum = 0;

            string str = data;

            for (int i = 0; i < str.Length; i++)
            {
                char ch = str[i];
                // The sum wraps at 256; for "{A", 123 + 65 = 188, 188 % 64 = 60 and 60 + 32 gives
                // '\', so the result always lies between character codes 32 and 95.
                ckSum = (byte)(ckSum + ch);
            }

            return (char)((ckSum % 64) + 32);
        }

        private string AssembleWriteString(string cmd, string dataString)
        {
            // With DeviceID 'K', DeviceAddress 5 and cmd "ABC", this gives "{K05ABC".
            string cmdString = string.Format("{{{0}{1:00}{2}", DeviceID, DeviceAddress, cmd);

            if (!string.IsNullOrEmpty(dataString))
                cmdString = string.Format("{0} {1}", cmdString, dataString);

            // The checksum covers the text before the pipe prefix is added, so '|' never enters
            // the sum.
            cmdString = string.Format("{0}{1}{2}", cmdString, CheckSum(cmdString), '\r');

            if (Slave)
                cmdString = string.Format("|{0}", cmdString);

            return cmdString;
        }

        private static int SafeParseResponseAddr(string idStr)
        {
            int safeId = 0;

            // Text that does not parse becomes 99, and parsed values are clamped to 0 through 99,
            // so "-5" becomes 0.
            if (!int.TryParse(idStr, out safeId))
                safeId = 99;

            safeId = Math.Max(safeId, 0);
            safeId = Math.Min(safeId, 99);

            return safeId;
        }
    }
}
