/*
 * Runs one measurement read per call: it opens a port of the configured type, sends a request
 * through the binary protocol object and collects one to three response messages, which it hands
 * to the caller's measurement object. The protocol object is created in the constructor and holds
 * the device id, address and slave flag that the forwarding properties expose. A successful read
 * records the sender id and address, and AutoDetectDriverType reads that id, so it only has an
 * effect after a successful ReadMeasurementData.
 */
using System;
using ZaldaRo.PortDriver;
using wDevicePortable.PortDriver;

namespace ZaldaRo.Driver.HygroLog
{
    public class HygroLogBase
    {
        /// <summary>
        /// AutoDetectDriverType only ever moves the type from DeviceBase to HLNT or HygroFlex.
        /// </summary>
        public enum HygroLogDriverType
        {
            DeviceBase = 0,
            HLNT,
            HygroFlex,
            HLNT_PT100
        }

        public enum eUnit : byte
        {
            UNIT_NONE = 0x00,
            UNIT_HUMI = 0x01,
            UNIT_HUMI_AW = 0x02,
            UNIT_C = 0x03,
            UNIT_F = 0x04,
            UNIT_hPA = 0x05,
            UNIT_InHG = 0x06,
            UNIT_PSI = 0x07,
            UNIT_kJkg = 0x08,
            UNIT_BTUlb = 0x09,
            UNIT_gm3 = 0x0A,
            UNIT_grft3 = 0x0B,
            UNIT_gkg = 0x0C,
            UNIT_grlb = 0x0D,
        };

        /// <summary>
        /// The DeviceID, DeviceAddress and Slave properties forward to this object and fall back to
        /// ' ', 99 and false only while it is null.
        /// </summary>
        protected BinaryProtocoll _Prot;

        public HygroLogDriverType DriverType { get; set; }

        public Type PortType { get; set; }
        public string PortAddress { get; set; }
        public int Baudrate { get; set; }
        public char DeviceID
        {
            get
            {
                if (_Prot == null)
                    return ' ';

                return _Prot.DeviceID;
            }

            set
            {
                if (_Prot != null)
                    _Prot.DeviceID = value;
            }
        }

        public int DeviceAddress
        {
            get
            {
                if (_Prot == null)
                    return 99;

                return _Prot.DeviceAddress;
            }
            set
            {
                if (_Prot != null)
                    _Prot.DeviceAddress = value;
            }
        }

        public bool Slave
        {
            get
            {
                if (_Prot == null)
                    return false;

                return _Prot.Slave;
            }
            set
            {
                if (_Prot != null)
                    _Prot.Slave = value;
            }
        }

        /// <summary>
        /// ReceiveID and ReceiveAddress are copied from the first response after all needed reads
        /// succeed, even when the command check below then rejects it.
        /// </summary>
        public char ReceiveID { get; protected set; }

        public int ReceiveAddress { get; protected set; }

        public HygroLogBase(Type portType, string addr, char devId, int devAddr, bool slave)
        {
            // A TCP-named port type given a bare host gets port 2101 appended, while an address
            // that already contains a colon is kept as given.
            if (portType.Name.Contains("TCP") && (addr.IndexOf(":") == -1))
                addr = string.Format("{0}:2101", addr);

            DriverType = HygroLogDriverType.DeviceBase;
            PortType = portType;
            PortAddress = addr;
            Baudrate = 57600;

            _Prot = new BinaryProtocoll(devId, devAddr, slave);
        }

        public AsciiProtocoll.Code ReadMeasurementData(HygroLogMeasurement readObj, int openTimeout = 800, int readTimeout = 1000)
        {
            // A null target returns UnknownError before any port is opened.
            if (readObj == null)
                return AsciiProtocoll.Code.UnknownError;

            int hnd = 0;

            try
            {
                // A handle of zero or less counts as a failed open and leads to CouldNotConnect.
                hnd = Port.Open(PortType, PortAddress, openTimeout);

                if (hnd > 0)
                {
                    Port.Config(hnd, Baudrate.ToString());

                    _Prot.WriteMessage(hnd, (byte)2, (byte)0);

                    BinaryProtocoll.BinaryResponse br0 = new BinaryProtocoll.BinaryResponse();
                    BinaryProtocoll.BinaryResponse br1 = new BinaryProtocoll.BinaryResponse();
                    BinaryProtocoll.BinaryResponse br2 = new BinaryProtocoll.BinaryResponse();

                    AsciiProtocoll.Code status = _Prot.ReadMessage(hnd, readTimeout, br0);
                    if (status == AsciiProtocoll.Code.OK)
                    {
                        // The first response decides how many more follow: the low seven bits of
                        // its byte 171 request a second message and the top bit a third, and any
                        // message not read is passed to SetData as null.
                        if ((br0.Data[171] & 0x7F) > 0)
                        {
                            status = _Prot.ReadMessage(hnd, readTimeout, br1);
                        }
                        else
                            br1 = null;
                    }
                    if (status == AsciiProtocoll.Code.OK)
                    {
                        if ((br0.Data[171] & 0x80) > 0)
                        {
                            status = _Prot.ReadMessage(hnd, readTimeout, br2);
                        }
                        else
                            br2 = null;
                    }
                    if (status == AsciiProtocoll.Code.OK)
                    {
                        ReceiveID = (char)br0.ID;
                        ReceiveAddress = br0.Address;

                        // Only command 130 in the first response is accepted; any other command
                        // yields DataError without calling SetData.
                        if (br0.Command == 130)
                            readObj.SetData(br0, br1, br2);
                        else
                            return AsciiProtocoll.Code.DataError;
                    }

                    return status;
                }

                return AsciiProtocoll.Code.CouldNotConnect;
            }
            catch (Exception)
            {
            }
            finally
            {
                // The handle is closed on every path that opened it, including the early returns
                // and a swallowed exception, which ends as UnknownError.
                if (hnd > 0)
                    Port.Close(hnd);
            }

            return AsciiProtocoll.Code.UnknownError;
        }

        public void AutoDetectDriverType()
        {
            // Once a type has been set this call changes nothing, and ids other than 'K', 'L' or
            // 'M' leave DeviceBase in place.
            if (DriverType == HygroLogDriverType.DeviceBase)
            {
                switch (ReceiveID)
                {
                    case 'K':
                    case 'L':
                        DriverType = HygroLogDriverType.HLNT;
                        break;

                    case 'M':
                        DriverType = HygroLogDriverType.HygroFlex;
                        break;
                }
            }
        }
    }
}
