/*
 * Exchanges property blocks with a device over the port driver, using the binary protocol held in
 * _Prot. Each call opens the port with the base class's type and address and configures it with
 * Baudrate. A finally block closes the port again whenever Open returned a positive handle.
 * Reading sends one request and expects five replies, which are handed together to
 * FlexProperties.SetData. Writing sends the serialized properties as four numbered chunks, and
 * each chunk must be acknowledged before the next is sent. Failures come back as Code values
 * rather than as exceptions.
 */
using static ZaldaRo.PortDriver.AsciiProtocoll;
using static ZaldaRo.PortDriver.BinaryProtocoll;
using ZaldaRo.PortDriver;
using System;
using System.Threading.Tasks;

namespace ZaldaRo.Driver.HygroLog.HygroFlex
{
    public class Flex : HygroLogBase
    {
        /// <summary>
        /// Command bytes passed as the first payload byte of WriteMessage; ReadProperties replies
        /// are checked for the command with its high bit set, e.g. 50 (0x32) comes back as 0xB2.
        /// </summary>
        public enum FlexCommands
        {
            ReadProperties = 50,
            WriteProperties = 51,
            ReadLanguage = 52,
            WriteLanguage = 53,
            ReadProbeStatus = 54,
        }

        public Flex(Type portType, String addr, char devId, int devAddr, bool slave) : base(portType, addr, devId, devAddr, slave) { }


        public Code ReadProperties(FlexProperties readObj, int openTimeout = 800, int readTimeout = 1000)
        {
            if (readObj == null)
                return Code.UnknownError;
            int port = 0;
            try
            {
                port = wDevicePortable.PortDriver.Port.Open(this.PortType, this.PortAddress, openTimeout);
                if (port > 0)
                {
                    wDevicePortable.PortDriver.Port.Config(port, this.Baudrate.ToString());
                    this._Prot.WriteMessage(port, (byte)FlexCommands.ReadProperties, 0);
                    BinaryResponse ans = new BinaryResponse();
                    BinaryResponse ans2;
                    BinaryResponse ans3;
                    BinaryResponse ans4;
                    BinaryResponse ans5;
                    // The first reply is given twice readTimeout. All five result codes are added
                    // onto Code.OK and the sum is compared with Code.OK below, so the replies are
                    // used only when the five codes together add nothing to it; every read runs
                    // even if an earlier one failed.
                    Code code = (Code)((int)Code.OK + (int)this._Prot.ReadMessage(port, readTimeout * 2, ans) +
                        (int)this._Prot.ReadMessage(port, readTimeout, ans2 = new BinaryResponse()) +
                        (int)this._Prot.ReadMessage(port, readTimeout, ans3 = new BinaryResponse()) +
                        (int)this._Prot.ReadMessage(port, readTimeout, ans4 = new BinaryResponse()) +
                        (int)this._Prot.ReadMessage(port, readTimeout, ans5 = new BinaryResponse()));

                    if (code == Code.OK)
                    {
                        // The sender's ID and address are taken from the first reply even if the
                        // command check below then fails.
                        this.ReceiveID = (char)ans.ID;
                        this.ReceiveAddress = ans.Address;
                        // All five frames must carry 0xB2, which is ReadProperties (0x32) with the
                        // high bit set; otherwise DataError is returned and readObj is left
                        // untouched.
                        if (ans.Command == 0xB2 && ans2.Command == 0xB2 && ans3.Command == 0xB2 && ans4.Command == 0xB2 && ans5.Command == 0xB2)
                        {
                            readObj.SetData(ans, ans2, ans3, ans4, ans5);
                            return code;
                        }
                        else
                            return Code.DataError;
                    }
                    else
                        return code;
                }
                else
                    return Code.CouldNotConnect;
            }
            catch (Exception)
            {
                return Code.UnknownError;
            }
            finally
            {
                if (port > 0)
                    wDevicePortable.PortDriver.Port.Close(port);
            }
        }

        public Code WriteProperties(FlexProperties writeObj, int openTimeout = 800, int readTimeout = 1000)
        {
            if (writeObj == null)
                return Code.UnknownError;
            byte[] data = null;
            if ((data = writeObj.GetData()) == null)
                return Code.UnknownError;

            int port = 0;
            try
            {
                port = wDevicePortable.PortDriver.Port.Open(this.PortType, this.PortAddress, openTimeout);
                if (port > 0)
                {
                    wDevicePortable.PortDriver.Port.Config(port, this.Baudrate.ToString());
                    // The serialized block goes out as four chunks of 194 bytes (776 bytes in
                    // total), chunk i starting at offset i*194; a shorter array makes Array.Copy
                    // throw, which ends in UnknownError.
                    for (int i = 0; i < 4; ++i)
                    {
                        byte[] cmdData = new byte[194];
                        Array.Copy(data, i * 194, cmdData, 0, cmdData.Length);
                        this._Prot.WriteMessage(port, (byte)FlexCommands.WriteProperties, (byte)i, cmdData);
                        BinaryResponse ans = new BinaryResponse();
                        if (this._Prot.ReadMessage(port, readTimeout, ans) != Code.OK)
                            return Code.DataError;
                        // The device acknowledges each chunk by returning its index in the reply's
                        // Code field; any other value or a failed read aborts with DataError, and
                        // the chunks already sent stay sent.
                        if (ans.Code != i)
                            return Code.DataError;
                        // Waits 25 ms after each acknowledged chunk before sending the next one.
                        Task.Delay(25).Wait();
                    }

                    return Code.OK;
                }
                else
                    return Code.CouldNotConnect;
            }
            catch (Exception)
            {
                return Code.UnknownError;
            }
            finally
            {
                if (port > 0)
                    wDevicePortable.PortDriver.Port.Close(port);
            }
        }
    }
}
