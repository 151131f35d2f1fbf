/*
 * Drives one measuring device over a port that each call opens itself. Read, Write and TestCommand
 * each open the port, set the baud rate and send an ASCII frame through AsciiProtocoll; when
 * ComViaHygroLog is set, Read and Write instead wrap that frame in a BinaryProtocoll packet. Each
 * call then reads the reply and closes the port again in a finally block. Every reply is read
 * through the ASCII protocol, and when ComViaHCC is set MakeHCC rewraps each command as an HCC
 * command for HCCProbeNumber. ReceiveID and ReceiveAddress keep the ID and address of the last
 * accepted reply, and AutoDetectDriverType combines them with a measurement's Typ to pick a
 * RoDriverType.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Reflection;

using wDevicePortable.PortDriver;
using ZaldaRo.PortDriver;

namespace ZaldaRo.Driver.A3000
{
    public class DeviceBase
    {
        /// <summary>
        /// Added to the reply timeout when ComViaHCC or ComViaHygroLog is set. It is also the
        /// default timeout of MakeHCC and WriteBinaryMessage, where any value up to 1000 selects
        /// the numeric probe form.
        /// </summary>
        private const int DEFAULTTIMEOUT = 500;
        /// <summary>
        /// Command byte that leads every packet WriteBinaryMessage hands to BinaryProtocoll.
        /// </summary>
        private const char HCC_READ = '+';

        /// <summary>
        /// Value of DriverType: DeviceBase means not yet identified, and GetSupportedTypes matches
        /// the other names against namespace suffixes.
        /// </summary>
        public enum RoDriverType { DeviceBase, AF4, AWD, DralaRix, CRP, HF5, HL20, HF77, HP23, HP32, HygroClip, HygroLab, LowDp, PF4, PF5 };
        /// <summary>
        /// Both protocol objects are created together in the constructor, and the DeviceID,
        /// DeviceAddress and Slave setters keep them in step. The ASCII one also reads every reply
        /// and supplies the checksum for binary frames.
        /// </summary>
        private AsciiProtocoll _Prot;
        private BinaryProtocoll _BinProt;

        public RoDriverType DriverType { get; set; }
        public Type PortType { get; set; }
        public string PortAddress { get; set; }
        public int Baudrate { get; set; }
        public bool ComViaHCC { get; set; }
        public bool ComViaHygroLog { get; set; }

        /// <summary>
        /// Probe slot placed into HCC and binary frames; MakeHCC writes it as a number and
        /// WriteBinaryMessage as a byte.
        /// </summary>
        public int HCCProbeNumber { get; set; }
        /// <summary>
        /// Extra attempts after the first: Read sends up to DefaultPacketRetry + 1 times, while
        /// Write allows this many resends in total across all its commands.
        /// </summary>
        public int DefaultPacketRetry { get; set; }

        /// <summary>
        /// The fallback values ' ', 99 and false are returned only while no ASCII protocol exists,
        /// and in that state the setters do nothing.
        /// </summary>
        public char DeviceID
        {
            get { return (_Prot == null) ? ' ' : _Prot.DeviceID; }
            set
            {
                if (_Prot == null) return;
                _Prot.DeviceID = value;
                _BinProt.DeviceID = value;
            }
        }

        public int DeviceAddress
        {
            get { return (_Prot == null) ? 99 : _Prot.DeviceAddress; }
            set
            {
                if (_Prot == null) return;
                _Prot.DeviceAddress = value;
                _BinProt.DeviceAddress = value;
            }
        }

        public bool Slave
        {
            get { return (_Prot == null) ? false : _Prot.Slave; }
            set
            {
                if (_Prot == null) return;
                _Prot.Slave = value;
                _BinProt.Slave = value;
            }
        }

        /// <summary>
        /// Set only after Read, Write or TestCommand accepts a reply; AutoDetectDriverType switches
        /// on this value.
        /// </summary>
        public char ReceiveID
        {
            get;
            private set;
        }

        public int ReceiveAddress
        {
            get;
            private set;
        }

        /// <summary>
        /// Port types whose name contains "TCP" and whose address has no colon get port 2101
        /// appended, so "host" becomes "host:2101". The baud rate starts at 19200 and DriverType at
        /// DeviceBase.
        /// </summary>
        public DeviceBase(Type portType, string addr, char devId, int devAddr, bool slave)
        {
            if (portType.Name.Contains("TCP") && (addr.IndexOf(":") == -1))
                addr = string.Format("{0}:2101", addr);

            DriverType = RoDriverType.DeviceBase;
            PortType = portType;
            PortAddress = addr;
            Baudrate = 19200;
            _Prot = new AsciiProtocoll(devId, devAddr, slave);
            _BinProt = new BinaryProtocoll(devId, devAddr, slave);
        }

        /// <summary>
        /// Collects the concrete types of this assembly that implement IReadObject, IWriteObject or
        /// ITestCommand. A type is kept when its namespace ends with the current DriverType name
        /// (for example HF5) or equals the namespace of this object's runtime type.
        /// </summary>
        public List<Type> GetSupportedTypes()
        {
            List<Type> types = new List<Type>();
            foreach(var t in typeof(DeviceBase).GetTypeInfo().Assembly.DefinedTypes.Where(t => !t.IsAbstract).Where(t =>
                (typeof(IReadObject).GetTypeInfo().IsAssignableFrom(t) ||
                typeof(IWriteObject).GetTypeInfo().IsAssignableFrom(t) ||
                typeof(ITestCommand).GetTypeInfo().IsAssignableFrom(t))).ToList())
            {
                string nmspace = t.Namespace;
                if (nmspace.EndsWith(this.DriverType.ToString())) types.Add(t.AsType());
                if (nmspace.Equals(this.GetType().Namespace)) types.Add(t.AsType());
            }

            return types;
        }

        /// <summary>
        /// Returns OK only when a reply with the matching command arrives. Any exception becomes
        /// UnknownError, and the port is closed on every path once it was opened.
        /// </summary>
        public AsciiProtocoll.Code Read(IReadObject readObj, int openTimeout=1000, int readTimeout=1000)
        {
            int handle = 0;
            try
            {
                // A handle of zero or less counts as a failed connection and yields
                // CouldNotConnect.
                if ((handle = Port.Open(PortType, PortAddress, openTimeout)) > 0)
                {
                    Port.Config(handle, Baudrate.ToString());

                    // Only the outgoing command is HCC-wrapped; the reply check below still
                    // compares against readObj.ReadCommand.
                    string command = readObj.ReadCommand;
                    string dataString = "";
                    if (ComViaHCC) MakeHCC(ref command, ref dataString);
                    // Each mode adds 500 ms, so with both flags set a 1000 ms timeout becomes 2000
                    // ms.
                    if (ComViaHCC) readTimeout += DEFAULTTIMEOUT;
                    if (ComViaHygroLog) readTimeout += DEFAULTTIMEOUT;

                    // Runs DefaultPacketRetry + 1 attempts: with DefaultPacketRetry at 2, a third
                    // failed reply ends the call. If DefaultPacketRetry is negative the loop never
                    // runs and UnknownError is returned.
                    for (int retry=0; retry <= DefaultPacketRetry; retry++)
                    {
                        // In HygroLog mode no timeout is passed, so the 500 default makes the
                        // probe byte HCCProbeNumber itself.
                        if (!ComViaHygroLog)
                            _Prot.WriteMessage(handle, command, dataString);
                        else
                            WriteBinaryMessage(handle, command, dataString);

                        var response = _Prot.ReadMessage(handle, readTimeout);
                        // The acknowledgement is recognised because it echoes the first three
                        // characters of the sent command unchanged, for example "RDD", or "HCC"
                        // when wrapped.
                        if (Slave && (response.Status == AsciiProtocoll.Code.OK) && (response.Command == command.Substring(0, 3)))
                        {
                            // Bei SLAVE-Kommunikation muss der Controller quittieren, deshalb müssen immer zwei Pakete empfangen werden.
                            response = _Prot.ReadMessage(handle, readTimeout);
                        }
                        
                        // A data reply carries the command in lower case, so for ReadCommand "RDD"
                        // only "rdd" is accepted. A payload of exactly "ERR" returns DataError at
                        // once, without a retry.
                        if ((response.Status == AsciiProtocoll.Code.OK) && (response.Command == readObj.ReadCommand.Substring(0, 3).ToLower()))
                        {
                            ReceiveID = response.ID;
                            ReceiveAddress = response.Address;
                            if (response.Data != "ERR")
                            {
                                readObj.SetData(response.Data);
                                return AsciiProtocoll.Code.OK;
                            }
                            else
                                return AsciiProtocoll.Code.DataError;
                        }
                        else if (retry >= DefaultPacketRetry)
                        {
                            // On the last attempt, a well-formed reply to some other command
                            // becomes DataError, while transport failures keep their own status.
                            return (response.Status == AsciiProtocoll.Code.OK) ? AsciiProtocoll.Code.DataError : response.Status;
                        }
                    }
                    return AsciiProtocoll.Code.UnknownError;
                }
                return AsciiProtocoll.Code.CouldNotConnect;
            }
            catch (Exception)
            {
                return AsciiProtocoll.Code.UnknownError;
            }
            finally
            {
                if (handle > 0) Port.Close(handle);
            }

        }

        /// <summary>
        /// Sends each entry of writeObj.Commands with the writeObj.Data entry at the same index and
        /// stops at the first rejected reply; Data needs at least as many entries as Commands.
        /// </summary>
        public AsciiProtocoll.Code Write(IWriteObject writeObj, int openTimeout = 800, int readTimeout=1000)
        {
            int handle = 0;
            // retryNr is shared by the whole command list, so DefaultPacketRetry limits the
            // resends of all commands together rather than of each one.
            int retries = DefaultPacketRetry;
            int retryNr = 0;

            try
            {
                if ((handle = Port.Open(PortType, PortAddress, openTimeout)) > 0)
                {
                    Port.Config(handle, Baudrate.ToString());

                    AsciiProtocoll.Response response = null;
                    string[] commands = writeObj.Commands;
                    string[] dataStrings = writeObj.Data;
                    retryNr = 0;

                    for(int ix=0; ix < commands.Length; ix++)
                    {
                        string command = commands[ix];
                        string dataString = dataStrings[ix];
                        if (ComViaHCC) MakeHCC(ref command, ref dataString);
                        if (ComViaHCC) readTimeout += DEFAULTTIMEOUT;
                        if (ComViaHygroLog) readTimeout += DEFAULTTIMEOUT;

                        // Unlike Read, this passes the current readTimeout, so once that exceeds
                        // 1000 the binary packet carries HCCProbeNumber + 17.
                        if (!ComViaHygroLog)
                            _Prot.WriteMessage(handle, command, dataString);
                        else
                            WriteBinaryMessage(handle, command, dataString, readTimeout);

                        response = _Prot.ReadMessage(handle, readTimeout);
                        if (Slave && (response.Status == AsciiProtocoll.Code.OK) && (response.Command == command.Substring(0, 3)))
                        {
                            // Bei SLAVE-Kommunikation muss der Controller quittieren, deshalb müssen immer zwei Pakete empfangen werden.
                            response = _Prot.ReadMessage(handle, readTimeout);
                        }

                        // A failed transport status resends the same command by stepping ix back;
                        // a reply with the wrong data or command is not retried.
                        if (response.Status != AsciiProtocoll.Code.OK)
                        {
                            if ((retries > 0) && (retryNr < retries))
                            {
                                retryNr++;
                                ix--;
                                continue;
                            }
                            else
                                return response.Status;
                        }
                        else if (response.Data != "OK")
                            return AsciiProtocoll.Code.DataError;

                        else if ((commands[ix] != "HCC") && (response.Command != commands[ix].Substring(0, 3).ToLower()))
                            return AsciiProtocoll.Code.DataError;
                    }
                    // An empty command list leaves response null and returns DataError. Otherwise
                    // ReceiveID and ReceiveAddress come from the reply to the last command.
                    if ((response != null) && (response.Status == AsciiProtocoll.Code.OK))
                    {
                        ReceiveID = response.ID;
                        ReceiveAddress = response.Address;
                        return AsciiProtocoll.Code.OK;
                    }
                    else
                        return AsciiProtocoll.Code.DataError;
                }
                return AsciiProtocoll.Code.CouldNotConnect;
            }
            catch (Exception)
            {
                return AsciiProtocoll.Code.UnknownError;
            }
            finally
            {
                if (handle > 0) Port.Close(handle);
            }
        }

        /// <summary>
        /// Runs a single TST command with no retry and no HygroLog path. The reply timeout is
        /// testCmd.Delay plus addTimeout, plus 500 when HCC is used.
        /// </summary>
        public AsciiProtocoll.Code TestCommand(ITestCommand testCmd, int openTimeout = 800, int addTimeout=0)
        {
            int handle = 0;
            try
            {
                if ((handle = Port.Open(PortType, PortAddress, openTimeout)) > 0)
                {
                    Port.Config(handle, Baudrate.ToString());

                    string command = "TST";
                    int timeout = testCmd.Delay + addTimeout;
                    // Pads the number to two digits and ends each part with ';', so Number 3 with
                    // Parameter "1" gives "03;1;".
                    string dataString = string.Format("{0:00};{1};", testCmd.Number, testCmd.Parameter);
                    if (ComViaHCC) MakeHCC(ref command, ref dataString);
                    if (ComViaHCC) timeout += DEFAULTTIMEOUT;

                    _Prot.WriteMessage(handle, command, dataString);
                    var response = _Prot.ReadMessage(handle, timeout);
                    if (Slave && (response.Status == AsciiProtocoll.Code.OK) && (response.Command == command.Substring(0, 3)))
                    {
                        // Bei SLAVE-Kommunikation muss der Controller quittieren, deshalb müssen immer zwei Pakete empfangen werden.
                        response = _Prot.ReadMessage(handle, timeout);
                    }

                    // The reply must carry "tst"; Result receives its raw payload unless that
                    // payload is "ERR".
                    if ((response.Status == AsciiProtocoll.Code.OK) && (response.Command == "tst"))
                    {
                        ReceiveID = response.ID;
                        ReceiveAddress = response.Address;
                        if (response.Data != "ERR")
                        {
                            testCmd.Result = response.Data;
                            return AsciiProtocoll.Code.OK;
                        }
                        else
                            return AsciiProtocoll.Code.DataError;
                    }
                    // Same mapping as Read: a valid reply to another command is DataError, and
                    // otherwise the transport status is passed on.
                    return (response.Status == AsciiProtocoll.Code.OK) ? AsciiProtocoll.Code.DataError : response.Status;
                }
                return AsciiProtocoll.Code.CouldNotConnect;
            }
            catch (Exception)
            {
                return AsciiProtocoll.Code.UnknownError;
            }
            finally
            {
                if (handle > 0) Port.Close(handle);
            }
        }

        /// <summary>
        /// Picks a type from ReceiveID and meas.Typ only while DriverType is still DeviceBase; a
        /// type already set is kept and reported as true. Unlisted combinations leave DeviceBase
        /// and return false, for example ID 'H' with Typ 60, while 'C' with Typ 25 selects PF5.
        /// </summary>
        public bool AutoDetectDriverType(DeviceMeasurement meas)
        {
            if (this.DriverType == RoDriverType.DeviceBase)
            {
                switch (ReceiveID)
                {
                    // For 'F', HygroClip is chosen when Typ is 1 to 6, 14, 20, 30 to 49, 60 to 79,
                    // 100 to 105, 110, 120 to 121, 142 to 145, 162 to 165 or 173.
                    case 'F':
                        if ((meas.Typ >= 1) && (meas.Typ <= 5)) DriverType = RoDriverType.HygroClip;
                        if (meas.Typ == 6) DriverType = RoDriverType.HygroClip;
                        if ((meas.Typ >= 14) && (meas.Typ <= 14)) DriverType = RoDriverType.HygroClip;
                        if ((meas.Typ >= 20) && (meas.Typ <= 20)) DriverType = RoDriverType.HygroClip;
                        if ((meas.Typ >= 30) && (meas.Typ <= 39)) DriverType = RoDriverType.HygroClip;
                        if ((meas.Typ >= 40) && (meas.Typ <= 49)) DriverType = RoDriverType.HygroClip;
                        if ((meas.Typ >= 60) && (meas.Typ <= 69)) DriverType = RoDriverType.HygroClip;
                        if ((meas.Typ >= 70) && (meas.Typ <= 79)) DriverType = RoDriverType.HygroClip;
                        if ((meas.Typ >= 100) && (meas.Typ <= 104)) DriverType = RoDriverType.HygroClip;
                        if (meas.Typ == 105) DriverType = RoDriverType.HygroClip;
                        if (meas.Typ == 110) DriverType = RoDriverType.HygroClip;
                        if ((meas.Typ >= 120) && (meas.Typ <= 121)) DriverType = RoDriverType.HygroClip;
                        if ((meas.Typ >= 142) && (meas.Typ <= 145)) DriverType = RoDriverType.HygroClip;
                        if ((meas.Typ >= 162) && (meas.Typ <= 165)) DriverType = RoDriverType.HygroClip;
                        if (meas.Typ == 173) DriverType = RoDriverType.HygroClip;
                        break;

                    case 'f':
                        if (meas.Typ == 1) DriverType = RoDriverType.LowDp;
                        break;

                    case 'H':
                        if ((meas.Typ >= 50) && (meas.Typ <= 59)) DriverType = RoDriverType.HF5;
                        if ((meas.Typ >= 77) && (meas.Typ <= 78)) DriverType = RoDriverType.HF77;
                        if ((meas.Typ >= 80) && (meas.Typ <= 89)) DriverType = RoDriverType.HP23;
                        if ((meas.Typ >= 152) && (meas.Typ <= 155)) DriverType = RoDriverType.HF5;
                        break;

                    case 'P':
                        if (meas.Typ == 21) DriverType = RoDriverType.HygroClip;
                        if (meas.Typ == 22) DriverType = RoDriverType.HF5;
                        if (meas.Typ == 23) DriverType = RoDriverType.HP23;
                        break;

                    // The IDs 'E', 'N', 'T' and 'J' select their type whatever Typ is.
                    case 'E':
                        DriverType = RoDriverType.PF4;
                        break;

                    case 'C':
                        if ((meas.Typ >= 10) && (meas.Typ <= 19)) DriverType = RoDriverType.CRP;
                        if ((meas.Typ >= 20) && (meas.Typ <= 39)) DriverType = RoDriverType.PF5;
                        break;

                    case 'N':
                        DriverType = RoDriverType.AF4;
                        break;

                    case 'T':
                        DriverType = RoDriverType.HygroLab;
                        break;

                    case 'J':
                        DriverType = RoDriverType.HP32;
                        break;
                }
            }

            return DriverType != RoDriverType.DeviceBase;
        }

        /// <summary>
        /// Moves the original command into the payload as "probe;CMD data" and replaces the command
        /// with "HCC". With HCCProbeNumber 2, "RDD" and empty data, the payload becomes "2;RDD ".
        /// Every caller here relies on the 500 default, so the numeric probe form is used.
        /// </summary>
        private void MakeHCC(ref string cmd, ref string dataString, int timeout=DEFAULTTIMEOUT)
        {
            if (timeout > 1000)
                dataString = string.Format("{0};{1} {2}", (char)(HCCProbeNumber + 'A'), cmd, dataString);
            else
                dataString = string.Format("{0};{1} {2}", HCCProbeNumber, cmd, dataString);
            cmd = "HCC";
        }

        /// <summary>
        /// Builds the ASCII frame "{ 99" plus cmd, adds " data" when data is not empty, then
        /// appends _Prot's checksum of that text and a carriage return. The result is encoded with
        /// AsciiProtocoll.ENC and sent as the payload of a binary packet led by '+' and a probe
        /// byte.
        /// </summary>
        private void WriteBinaryMessage(int handle, string cmd, string data, int timeout = DEFAULTTIMEOUT)
        {
            string message = string.Format("{{ 99{0}", cmd);
            if (!string.IsNullOrEmpty(data)) message = string.Format("{0} {1}", message, data);
            message = string.Format("{0}{1}\r", message, _Prot.CheckSum(message));
            byte[] buffer = AsciiProtocoll.ENC.GetBytes(message);

            // Timeouts up to 1000 send HCCProbeNumber as the probe byte, and larger ones send
            // HCCProbeNumber + 17.
            if (timeout <= 1000)
                _BinProt.WriteMessage(handle, (byte)HCC_READ, (byte)HCCProbeNumber, buffer);
            else
                _BinProt.WriteMessage(handle, (byte)HCC_READ, (byte)(HCCProbeNumber + 17), buffer);
        }

        /// <summary>
        /// Formats prodID and the seconds between the fixed reference date and prodDate as
        /// "id-NNNNNNNNNN". Dates before the reference clamp to zero and the count is capped at ten
        /// digits, so prodID 5 with 90 seconds gives "5-0000000090".
        /// </summary>
        internal static string FormatRPC(byte prodID, DateTime prodDate)
        {
            double time = (prodDate - new DateTime(2007, 1, 1)).TotalSeconds;
            time = Math.Max(time, 0);
            time = Math.Min(time, 9999999999);
            return string.Format("{0}-{1:0000000000}", prodID, time);
        }
    }
}
