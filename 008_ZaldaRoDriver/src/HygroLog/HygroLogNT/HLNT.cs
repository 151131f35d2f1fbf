/*
 * Talks to a data logger over a port using a binary request/response protocol. It reads and writes
 * configuration blocks, lists and downloads log files, sets the clock, runs tests, stops probe
 * logging, deletes files and locks the device. Each public method opens its own port handle, sets
 * the baud rate, exchanges messages through _Prot and closes the handle in finally, so no
 * connection is kept between calls. Most methods accept a reply only if its command byte is the
 * request byte with bit 0x80 set, and they copy the reply's ID and address into ReceiveID and
 * ReceiveAddress. ReadFile needs the name and size that a ReadDirectory listing supplies.
 */
using ZaldaRo.PortDriver.AsciiProtocoll;
using ZaldaRo.PortDriver.BinaryProtocoll;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net.Sockets;
using System.Text;
using System.Threading.Tasks;
using wDevicePortable.PortDriver;

namespace ZaldaRo.Driver.HygroLog.HygroLogNT
{
    public partial class HLNT : HygroLogBase
    {
        #region Konstruktor | Init

        /// <summary>
        /// Konstruktor
        /// </summary>
        /// <param name="portType">Port-Typ</param>
        /// <param name="addr">Port-Adresse</param>
        /// <param name="devId">Device-ID</param>
        /// <param name="devAddr">Device-Adresse</param>
        /// <param name="slave">Slave</param>
        public HLNT(Type portType, string addr, char devId, int devAddr, bool slave) : base(portType, addr, devId, devAddr, slave)
        {
        }

        #endregion Konstruktor | Init

        #region READ Commands

        /// <summary>
        /// Read Status-Data
        /// </summary>
        /// <param name="readObj">Read-Object</param>
        /// <param name="openTimeout">Open-Timeout</param>
        /// <param name="readTimeout">Read-Timeout</param>
        /// <returns></returns>
        public Code ReadStatusData(HLNTStatus readObj, int openTimeout = 800, int readTimeout = 1000)
        {
            // A null target gives UnknownError before any port is opened, so nothing has to be
            // closed.
            if (readObj == null)
            {
                return Code.UnknownError;
            }

            // Starts at 0 so that finally closes the port only if Port.Open returned a positive
            // handle.
            int portHandle = 0;

            try
            {
                portHandle = Port.Open(PortType, PortAddress, openTimeout);
                if (portHandle > 0)
                {
                    Port.Config(portHandle, Baudrate.ToString());
                    // Sends the same command as ReadLogConfig; the status block is taken from
                    // further along in that same reply.
                    _Prot.WriteMessage(portHandle, (byte)HLNTCommands.ReadLoggConfig, 0);
                    BinaryResponse receiveObj = new BinaryResponse();
                    var resCode = _Prot.ReadMessage(portHandle, readTimeout, receiveObj);
                    if (resCode == Code.OK)
                    {
                        // These shared properties are set from any reply that reads OK, even one
                        // that is then rejected with DataError below.
                        ReceiveID = (char)receiveObj.ID;
                        ReceiveAddress = receiveObj.Address;

                        // The device answers with the request command plus bit 0x80. For example,
                        // a request byte 0x12 expects 0x92 back.
                        if (receiveObj.Command == ((byte)HLNTCommands.ReadLoggConfig | 0x80))
                        {
                            var newData = new byte[246];
                            // Skips the first 640 bytes, which ReadLogConfig uses as the log
                            // config, and takes the next 246 bytes (640 to 885). If the reply is
                            // shorter than 886 bytes, Array.Copy throws and the catch returns
                            // UnknownError.
                            Array.Copy(receiveObj.Data, 640, newData, 0, newData.Length);
                            receiveObj.Data = newData;
                            readObj.SetData(receiveObj);
                            return resCode;
                        }
                        else
                        {
                            return Code.DataError;
                        }
                    }
                    else
                    {
                        return resCode;
                    }
                }
                else
                {
                    return Code.CouldNotConnect;
                }
            }
            catch (Exception)
            {
                // Any exception from port, protocol or copy steps becomes UnknownError; finally
                // still closes the handle.
                return Code.UnknownError;
            }
            finally
            {
                if (portHandle > 0)
                {
                    Port.Close(portHandle);
                }
            }
        }     

        /// <summary>
        /// Read Properties
        /// </summary>
        /// <param name="readObj">Read-Objekt</param>
        /// <param name="openTimeout">Open-Timeout</param>
        /// <param name="readTimeout">Read-Timeout</param>
        /// <returns></returns>
        public Code ReadProperties(HLNTProperties readObj, int openTimeout = 800, int readTimeout = 1000)
        {
            if (readObj == null)
            {
                return Code.UnknownError;
            }

            int portHandle = 0;

            try
            {
                portHandle = Port.Open(PortType, PortAddress, openTimeout);
                if (portHandle > 0)
                {
                    Port.Config(portHandle, Baudrate.ToString());
                    _Prot.WriteMessage(portHandle, (byte)HLNTCommands.ReadProperties, 0);
                    BinaryResponse receiveObj = new BinaryResponse();
                    var resCode = _Prot.ReadMessage(portHandle, readTimeout, receiveObj);
                    if (resCode == Code.OK)
                    {
                        ReceiveID = (char)receiveObj.ID;
                        ReceiveAddress = receiveObj.Address;

                        if (receiveObj.Command == ((byte)HLNTCommands.ReadProperties | 0x80))
                        {
                            // Trims the reply to exactly 896 bytes, the same size WriteProperties
                            // sends in four 224-byte chunks. A shorter reply throws and ends as
                            // UnknownError.
                            var newData = new byte[896];
                            Array.Copy(receiveObj.Data, newData, newData.Length);
                            receiveObj.Data = newData;
                            readObj.SetData(receiveObj);
                            return resCode;
                        }
                        else
                        {
                            return Code.DataError;
                        }
                    }
                    else
                    {
                        return resCode;
                    }
                }
                else
                {
                    return Code.CouldNotConnect;
                }
            }
            catch (Exception)
            {
                return Code.UnknownError;
            }
            finally
            {
                if (portHandle > 0)
                {
                    Port.Close(portHandle);
                }
            }
        }

        /// <summary>
        /// Read Logging Config
        /// </summary>
        /// <param name="readObj">Read-Object</param>
        /// <param name="openTimeout">Open-Timeout</param>
        /// <param name="readTimeout">Read-Timeout</param>
        /// <returns></returns>
        public Code ReadLogConfig(HLNTLogConfig readObj, int openTimeout = 800, int readTimeout = 1000)
        {
            if (readObj == null)
            {
                return Code.UnknownError;
            }

            int portHandle = 0;

            try
            {
                portHandle = Port.Open(PortType, PortAddress, openTimeout);
                if (portHandle > 0)
                {
                    Port.Config(portHandle, Baudrate.ToString());
                    _Prot.WriteMessage(portHandle, (byte)HLNTCommands.ReadLoggConfig, 0);
                    BinaryResponse receiveObj = new BinaryResponse();
                    var resCode = _Prot.ReadMessage(portHandle, readTimeout, receiveObj);

                    if (resCode == Code.OK)
                    {
                        ReceiveID = (char)receiveObj.ID;
                        ReceiveAddress = receiveObj.Address;

                        if (receiveObj.Command == ((byte)HLNTCommands.ReadLoggConfig | 0x80))
                        {
                            // Keeps the first 640 bytes, the size WriteLogConfig sends as 240 +
                            // 240 + 160.
                            var newData = new byte[640];
                            Array.Copy(receiveObj.Data, newData, newData.Length);
                            receiveObj.Data = newData;
                            readObj.SetData(receiveObj);
                            return resCode;
                        }
                        else
                        {
                            return Code.DataError;
                        }
                    }
                    else
                    {
                        return resCode;
                    }
                }
                else
                {
                    return Code.CouldNotConnect;
                }
            }
            catch (Exception)
            {
                return Code.UnknownError;
            }
            finally
            {
                if (portHandle > 0)
                {
                    Port.Close(portHandle);
                }
            }
        }


        /// <summary>
        /// Lesen des Dateiverzeichnisses
        /// </summary>
        /// <param name="readObj">Zielobjekt, wo die Datei Informationen gespeichert werden soll</param>
        /// <param name="openTimeout">Open-Timeout in Millisekunden</param>
        /// <param name="readTimeout">Read-Timeout in Millisekunden</param>
        /// <returns></returns>
        public Code ReadDirectory(List<HLNTDirectoryEntry> readObj, int openTimeout = 800, int readTimeout = 2000)
        {
            // Entries are appended, so the caller's list is not cleared first.
            if (readObj == null)
            {
                return Code.UnknownError;
            }

            int portHandle = 0;

            try
            {
                portHandle = Port.Open(PortType, PortAddress, openTimeout);
                if (portHandle > 0)
                {
                    Port.Config(portHandle, Baudrate.ToString());
                    _Prot.WriteMessage(portHandle, (byte)HLNTCommands.ReadDirectory, 0);
                    // Stays Timeout unless at least one entry passes the extension filter, so an
                    // empty or fully filtered listing returns Timeout.
                    Code resCode = Code.Timeout;

                    // The device sends one reply per directory entry. The loop ends only when a
                    // read fails, normally by timing out after the last entry.
                    do
                    {
                        BinaryResponse receiveObj = new BinaryResponse();
                        // The longer default read timeout of 2000 ms also sets how long the method
                        // waits after the last entry.
                        var readCode = _Prot.ReadMessage(portHandle, readTimeout, receiveObj);
                        if (readCode == Code.OK)
                        {
                            ReceiveID = (char)receiveObj.ID;
                            ReceiveAddress = receiveObj.Address;

                            if (receiveObj.Command == ((byte)HLNTCommands.ReadDirectory | 0x80))
                            {
                                // Each reply holds one entry. Bytes 0-7 are the name and 8-10 the
                                // extension, both trimmed; 14 and 16 hold the creation time and
                                // date, 22 and 24 the write time and date, and 28 holds the size
                                // as a 32-bit integer.
                                var d = receiveObj.Data;
                                string filename = ENC.GetString(d, 0, 8).Trim();
                                string extension = ENC.GetString(d, 8, 3).Trim();
                                int length = BitConverter.ToInt32(d, 28);
                                // A size that reads as negative is stored as 0.
                                if (length < 0) length = 0;
                                ushort cr = BitConverter.ToUInt16(d, 16);
                                // Date in the packed FAT/DOS format: bits 0-4 day, 5-8 month, 9-15
                                // years after 1980. Day and month are 1-based, so 1 is subtracted
                                // before they are added to 1 January 1980.
                                int dw = (cr & 0x1F) - 1;
                                int mon = ((cr >> 5) & 0xF) - 1;
                                int yr = cr >> 9;
                                // Time in the packed DOS format: bits 11-15 hours, 5-10 minutes,
                                // 0-4 seconds divided by 2. For example, 31343 gives h = 15, m =
                                // 19 and s = 15 * 2 = 30, so 15:19:30.
                                ushort hmsc = BitConverter.ToUInt16(d, 14);
                                int h = hmsc >> 11;
                                int m = (hmsc >> 5) & 0x3F;
                                int s = (hmsc & 0x1F) * 2;
                                // The date is built by adding offsets to a base date. A zero day
                                // or month field gives -1 and moves the date back.
                                DateTime creation = new DateTime(1980, 01, 01);
                                creation = creation.AddYears(yr);
                                creation = creation.AddMonths(mon);
                                creation = creation.AddDays(dw);
                                creation = creation.AddHours(h);
                                creation = creation.AddMinutes(m);
                                creation = creation.AddSeconds(s);

                                // The write date and time use the same decoding as the creation
                                // date, read from offsets 24 and 22.
                                ushort wr = BitConverter.ToUInt16(d, 24);
                                dw = (wr & 0x1F) - 1;
                                mon = ((wr >> 5) & 0xF) - 1;
                                yr = wr >> 9;
                                ushort hms = BitConverter.ToUInt16(d, 22);
                                h = hms >> 11;
                                m = (hms >> 5) & 0x3F;
                                s = (hms & 0x1F) * 2;
                                DateTime write = new DateTime(1980, 01, 01);
                                write = write.AddYears(yr);
                                write = write.AddMonths(mon);
                                write = write.AddDays(dw);
                                write = write.AddHours(h);
                                write = write.AddMinutes(m);
                                write = write.AddSeconds(s);

                                // Keeps the entry only if its lower-cased extension occurs
                                // somewhere inside this fixed string. "log" passes, and so does an
                                // empty extension, because every string contains the empty string.
                                if ("ev2logxls".Contains(extension.ToLower()))
                                {
                                    HLNTDirectoryEntry newEntry = new HLNTDirectoryEntry()
                                    {
                                        FileName = $"{filename}.{extension}",
                                        Length = length,
                                        CreationTime = creation,
                                        WriteTime = write
                                    };
                                    readObj.Add(newEntry);
                                    // The first kept entry switches the result to OK. Later reply
                                    // failures only end the loop and do not undo this.
                                    resCode = Code.OK;
                                }
                            }
                            else
                            {
                                // A reply with an unexpected command aborts the listing at once.
                                // Entries already added stay in the list.
                                return Code.DataError;
                            }
                        }
                        else
                        {
                            break;
                        }
                    } while (true);


                    // Reached only through the break on a failed read.
                    return resCode;
                }
                else
                {
                    return Code.CouldNotConnect;
                }
            }
            catch (Exception)
            {
                return Code.UnknownError;
            }
            finally
            {
                if (portHandle > 0)
                {
                    Port.Close(portHandle);
                }
            }
        }

        /// <summary>
        /// Lesen einer HLN NT Datei
        /// </summary>
        /// <param name="logFile">File-Objekt, in dem die Informationen für die Datei stehen - muss voher vom ReadDirectory geholt worden sein</param>
        /// <param name="openTimeout">Open-Timeout in Millisekunden</param>
        /// <param name="readTimeout">Read-Timeout in Millisekunden</param>
        /// <returns></returns>
        public Code ReadFile(HLNTLogFile logFile, int openTimeout = 800, int readTimeout = 1000)
        {
            // check parameters
            if (logFile == null)
            {
                return Code.UnknownError;
            }    

            // The checks below require an 8.3 name with its dot, 12 characters such as
            // "ABCDEFGH.LOG", and a non-zero size. ReadDirectory produces names in this form.
            if (string.IsNullOrEmpty(logFile.FileName))
            {
                return Code.UnknownError;
            }

            if (logFile.FileName.Length != 12)
            {
                return Code.UnknownError;
            }

            if (logFile.FileSize == 0)
            {
                return Code.UnknownError;
            }

            


            int portHandle = 0;

            try
            {
                portHandle = Port.Open(PortType, PortAddress, openTimeout);
                if (portHandle > 0)
                {
                    Port.Config(portHandle, Baudrate.ToString());

                    // calculate blocks to transmit
                    int blocksize = 512;
                    // Splits the size into 512-byte blocks, rounding up. For example, 1300 bytes
                    // gives ceil(2.54) = 3 blocks.
                    var blocks = Convert.ToInt32(Math.Ceiling((double)logFile.FileSize / blocksize));

                    // create command send buffer
                    var name = logFile.FileName.Replace(".", "");
                    // Removing the dot from a 12-character name leaves 11 characters, which fill
                    // bytes 0-10 of the 15-byte parameter buffer.
                    var fileNameBuffer = ENC.GetBytes(name);
                    var fileReadParams = new byte[15];
                    Array.Copy(fileNameBuffer, 0, fileReadParams, 0, fileNameBuffer.Length);


                    // create transfer buffer
                    using (MemoryStream ms = new MemoryStream())
                    {
                        // init read Command
                        ushort offsetStart = Convert.ToUInt16(0);
                        // The end offset is the block count. Above 65535 blocks, Convert.ToUInt16
                        // throws and the method returns UnknownError.
                        ushort offsetEnd = Convert.ToUInt16(blocks);
                        // 11 - 12 Offset Start
                        var bufStart = BitConverter.GetBytes(offsetStart);
                        // Both offsets are copied as 2 bytes in the machine's byte order returned
                        // by BitConverter.
                        Array.Copy(bufStart, 0, fileReadParams, 11, bufStart.Length);
                        // 13 - 14 Offset End
                        var bufEnd = BitConverter.GetBytes(offsetEnd);
                        Array.Copy(bufEnd, 0, fileReadParams, 13, bufEnd.Length);


                        // Parameter Clean-Up
                        var cleanUp = new byte[blocksize];
                        while (Port.Read(portHandle, ref cleanUp, 5) > 0) ;

                        // read protocol overhead wait
                        Task.Delay(5).Wait();

                        // Before sending, the drain loop above reads with a 5 ms timeout until
                        // nothing arrives, so stale bytes cannot be taken as file data. Afterwards
                        // the file arrives as raw bytes that are read with Port.Read, not through
                        // _Prot.ReadMessage.
                        _Prot.WriteMessage(portHandle, (byte)HLNTCommands.ReadFile, 0, fileReadParams);
                        // read protocol overhead wait
                        Task.Delay(20).Wait();

                        for (int i = 0; i < blocks; i++)
                        {
                            // Every block is 512 bytes except the last, which holds the remainder.
                            // For 1300 bytes the reads are 512, 512 and 276.
                            var vSize = Math.Min(blocksize, logFile.FileSize - (i * blocksize));
                            var buffer = new byte[vSize];
                            // The read must return exactly the requested count. A short read stops
                            // the transfer with Timeout, and the data already read is dropped.
                            if (Port.Read(portHandle, ref buffer, readTimeout) == buffer.Length)
                            {
                                ms.Write(buffer, 0, buffer.Length);
                            }
                            else
                            {
                                return Code.Timeout;
                            }
                        }

                        // The total is checked against the size from the directory before Content
                        // is replaced, so a failed transfer leaves Content as it was.
                        if (ms.Length == logFile.FileSize)
                        {
                            logFile.Content = ms.ToArray();
                            ms.Dispose();
                            return Code.OK;
                        }
                        else
                        {
                            return Code.DataError;
                        }
                    }                    
                }
                else
                {
                    return Code.CouldNotConnect;
                }
            }
            catch (Exception)
            {
                return Code.UnknownError;
            }
            finally
            {
                if (portHandle > 0)
                {
                    Port.Close(portHandle);
                }
            }
        }

        #endregion READ Commands

        #region WRITE Commands

        /// <summary>
        /// Write Properties
        /// </summary>
        /// <param name="writeObj">Write-Object</param>
        /// <param name="openTimeout">Open-Timeout</param>
        /// <param name="readTimeout">Read-Timeout</param>
        /// <returns></returns>
        public Code WriteProperties(HLNTProperties writeObj, int openTimeout = 800, int readTimeout = 1000)
        {
            if (writeObj == null)
            {
                return Code.UnknownError;
            }

            byte[] writeData = null;
            // GetData must return at least 896 bytes. Fewer make Array.Copy throw inside the try,
            // which gives UnknownError.
            if ((writeData = writeObj.GetData()) == null)
            {
                return Code.UnknownError;
            }
            else
            {
                int portHandle = 0;

                try
                {
                    portHandle = Port.Open(PortType, PortAddress, openTimeout);
                    if (portHandle > 0)
                    {
                        Port.Config(portHandle, Baudrate.ToString());

                        // Sends the 896-byte block as four chunks of 224 bytes. The chunk index
                        // goes in the message's parameter byte, so chunk i covers bytes i*224 to
                        // i*224+223.
                        for (int i = 0; i < 4; i++)
                        {
                            var data = new byte[224];
                            Array.Copy(writeData, i * 224, data, 0, data.Length);
                            _Prot.WriteMessage(portHandle, (byte)HLNTCommands.WriteProperties, (byte)i, data);
                            BinaryResponse receiveObj = new BinaryResponse();
                            var resCode = _Prot.ReadMessage(portHandle, readTimeout, receiveObj);
                            if (resCode == Code.OK)
                            {
                                // A non-zero code in the acknowledgement rejects the chunk. The
                                // chunks already written are not rolled back.
                                if (receiveObj.Code > 0)
                                {
                                    return Code.DataError;
                                }
                                else
                                {
                                    // Pauses 100 ms after each accepted chunk before the next one
                                    // is sent.
                                    Task.Delay(100).Wait();
                                }
                            }
                            else
                            {
                                return Code.DataError;
                            }
                        }
                        return Code.OK;
                    }
                    else
                    {
                        return Code.CouldNotConnect;
                    }
                }
                catch (Exception)
                {
                    return Code.UnknownError;
                }
                finally
                {
                    if (portHandle > 0)
                    {
                        Port.Close(portHandle);
                    }
                }
            }
        }


        /// <summary>
        /// Write Logging Config
        /// </summary>
        /// <param name="writeObj">Write-Object</param>
        /// <param name="openTimeout">Open-Timeout</param>
        /// <param name="readTimeout">Read-Timeout</param>
        /// <returns></returns>
        public Code WriteLogConfig(HLNTLogConfig writeObj, int openTimeout = 800, int readTimeout = 1000)
        {
            if (writeObj == null)
            {
                return Code.UnknownError;
            }

            byte[] writeData = null;
            if ((writeData = writeObj.GetData()) == null)
            {
                return Code.UnknownError;
            }
            else
            {
                int portHandle = 0;

                try
                {
                    portHandle = Port.Open(PortType, PortAddress, openTimeout);
                    if (portHandle > 0)
                    {
                        Port.Config(portHandle, Baudrate.ToString());

                        for (int i = 0; i < 3; i++)
                        {
                            // Chunks 0 and 1 carry 240 bytes and chunk 2 carries 160, taken from
                            // offsets 0, 240 and 480. That covers exactly the 640 bytes
                            // ReadLogConfig reads, and GetData must supply at least that many.
                            var len = i < 2 ? 240 : 160;
                            var data = new byte[len];
                            Array.Copy(writeData, i * 240, data, 0, data.Length);
                            _Prot.WriteMessage(portHandle, (byte)HLNTCommands.WriteLoggConfig, (byte)i, data);
                            BinaryResponse receiveObj = new BinaryResponse();
                            var resCode = _Prot.ReadMessage(portHandle, readTimeout, receiveObj);
                            if (resCode == Code.OK)
                            {
                                if (receiveObj.Code > 0)
                                {
                                    return Code.DataError;
                                }
                                else
                                {
                                    Task.Delay(100).Wait();
                                }
                            }
                            else
                            {
                                return Code.DataError;
                            }
                        }
                        return Code.OK;
                    }
                    else
                    {
                        return Code.CouldNotConnect;
                    }
                }
                catch (Exception)
                {
                    return Code.UnknownError;
                }
                finally
                {
                    if (portHandle > 0)
                    {
                        Port.Close(portHandle);
                    }
                }
            }
        }


        /// <summary>
        /// Aktualisieren der Zeiteinstellung
        /// </summary>
        /// <param name="dateTime">Zeitstempel</param>
        /// <param name="openTimeout">Open-Timeout</param>
        /// <param name="readTimeout">Read-Timeout</param>
        /// <returns></returns>
        public Code UpdateTime(DateTime dateTime, int openTimeout = 800, int readTimeout = 1000)
        {
            // code zusammenbauen
            var code = new byte[28];
            // Builds the fixed 28-byte parameter block in order. This runs before the try, so an
            // exception here reaches the caller instead of becoming UnknownError.
            using (var ms = new MemoryStream(code))
            {
                // A fixed text padded to 15 characters, followed by one zero byte.
                ms.Write(ENC.GetBytes("Brasatra AG".PadRight(15)));
                ms.Write((byte)0);
                ms.Write(0); // Additional Function
                ms.Write(0); // Additional Parameter Length
                // The time is sent as seconds since the reference date divided by 5. For example,
                // one hour later gives 3600 / 5 = 720. A time before the reference date is
                // negative, so the conversion throws OverflowException.
                ms.Write((uint)Convert.ToUInt32((dateTime - new DateTime(2000, 01, 01)).TotalSeconds / 5d));
            }

            int portHandle = 0;

            try
            {
                portHandle = Port.Open(PortType, PortAddress, openTimeout);
                if (portHandle > 0)
                {
                    Port.Config(portHandle, Baudrate.ToString());
                    _Prot.WriteMessage(portHandle, (byte)HLNTCommands.UpdateTime, 0, code);
                    BinaryResponse receiveObj = new BinaryResponse();
                    // Returns the read result directly, without checking the reply's command or
                    // updating ReceiveID and ReceiveAddress.
                    return _Prot.ReadMessage(portHandle, readTimeout, receiveObj);
                }
                else
                {
                    return Code.CouldNotConnect;
                }
            }
            catch (Exception)
            {
                return Code.UnknownError;
            }
            finally
            {
                if (portHandle > 0)
                {
                    Port.Close(portHandle);
                }
            }
        }

        /// <summary>
        /// Schreiben des Test-Parameters
        /// </summary>
        /// <param name="testNr">Test-Nummer</param>
        /// <param name="openTimeout">Open-Timeout</param>
        /// <param name="readTimeout">Read-Timeout</param>
        /// <returns></returns>
        public Code WriteTest(int testNr, int openTimeout = 800, int readTimeout = 1000)
        {
            int portHandle = 0;

            try
            {
                portHandle = Port.Open(PortType, PortAddress, openTimeout);
                if (portHandle > 0)
                {
                    Port.Config(portHandle, Baudrate.ToString());
                    // The test number is sent only as the parameter byte. In an unchecked context,
                    // values above 255 keep only their low 8 bits.
                    _Prot.WriteMessage(portHandle, (byte)HLNTCommands.Test, (byte)testNr);
                    BinaryResponse receiveObj = new BinaryResponse();
                    var resCode = _Prot.ReadMessage(portHandle, readTimeout, receiveObj);
                    if (resCode == Code.OK)
                    {
                        ReceiveID = (char)receiveObj.ID;
                        ReceiveAddress = receiveObj.Address;

                        if (receiveObj.Command == ((byte)HLNTCommands.Test | 0x80))
                        {
                            return resCode;
                        }
                        else
                        {
                            return Code.DataError;
                        }
                    }
                    else
                    {
                        return resCode;
                    }
                }
                else
                {
                    return Code.CouldNotConnect;
                }
            }
            catch (Exception)
            {
                return Code.UnknownError;
            }
            finally
            {
                if (portHandle > 0)
                {
                    Port.Close(portHandle);
                }
            }
        }

        #endregion WRITE Commands

        #region EXECUTE Commands

        /// <summary>
        /// Beenden der Aufzeichung für einen Fühler
        /// </summary>
        /// <param name="probeNr">Fühler-Index</param>
        /// <param name="openTimeout">Open-Timeout</param>
        /// <param name="readTimeout">Read-Timeout</param>
        /// <returns></returns>
        public Code StopProbeLogging(int probeNr, int openTimeout = 800, int readTimeout = 1000)
        {
            int portHandle = 0;

            try
            {
                portHandle = Port.Open(PortType, PortAddress, openTimeout);
                if (portHandle > 0)
                {
                    Port.Config(portHandle, Baudrate.ToString());
                    // The probe index goes in the parameter byte, with the same one-byte limit as
                    // WriteTest.
                    _Prot.WriteMessage(portHandle, (byte)HLNTCommands.StopLogging, (byte)probeNr);
                    BinaryResponse receiveObj = new BinaryResponse();
                    var resCode = _Prot.ReadMessage(portHandle, readTimeout, receiveObj);
                    if (resCode == Code.OK)
                    {
                        ReceiveID = (char)receiveObj.ID;
                        ReceiveAddress = receiveObj.Address;

                        if (receiveObj.Command == ((byte)HLNTCommands.StopLogging | 0x80))
                        {
                            return resCode;
                        }
                        else
                        {
                            return Code.DataError;
                        }
                    }
                    else
                    {
                        return resCode;
                    }
                }
                else
                {
                    return Code.CouldNotConnect;
                }
            }
            catch (Exception)
            {
                return Code.UnknownError;
            }
            finally
            {
                if (portHandle > 0)
                {
                    Port.Close(portHandle);
                }
            }
        }

        /// <summary>
        /// Löschen einer Datei
        /// </summary>
        /// <param name="file">Datei, die gelöscht werden soll</param>
        /// <param name="openTimeout">Open-Timeout</param>
        /// <param name="readTimeout">Read-Timeout</param>
        /// <returns></returns>
        public Code DeleteFile(HLNTDirectoryEntry file, int openTimeout = 800, int readTimeout = 1000)
        {
            int portHandle = 0;

            try
            {
                portHandle = Port.Open(PortType, PortAddress, openTimeout);
                if (portHandle > 0)
                {
                    Port.Config(portHandle, Baudrate.ToString());

                    // A null file throws here and gives UnknownError. The dot is removed, so
                    // "ABCDEFGH.LOG" becomes "ABCDEFGHLOG", which must be 11 characters.
                    var fileName = file.FileName.Split('.');
                    var param = string.Join("", fileName);
                    // The check comes after the port is opened, so an invalid name returns
                    // UnknownError and finally still closes the handle.
                    if (param.Length != 11)
                    {
                        return Code.UnknownError;
                    }
                    var data = ENC.GetBytes(param);


                    _Prot.WriteMessage(portHandle, (byte)HLNTCommands.DeleteFile, 0, data);
                    BinaryResponse receiveObj = new BinaryResponse();
                    var resCode = _Prot.ReadMessage(portHandle, readTimeout, receiveObj);
                    if (resCode == Code.OK)
                    {
                        ReceiveID = (char)receiveObj.ID;
                        ReceiveAddress = receiveObj.Address;

                        if (receiveObj.Command == ((byte)HLNTCommands.DeleteFile | 0x80))
                        {
                            return resCode;
                        }
                        else
                        {
                            return Code.DataError;
                        }
                    }
                    else
                    {
                        return resCode;
                    }
                }
                else
                {
                    return Code.CouldNotConnect;
                }
            }
            catch (Exception)
            {
                return Code.UnknownError;
            }
            finally
            {
                if (portHandle > 0)
                {
                    Port.Close(portHandle);
                }
            }
        }

        /// <summary>
        /// Devica Lock schreiben (true|false)
        /// </summary>
        /// <param name="enable">Gerät sperren|freigeben</param>
        /// <param name="openTimeout">Open-Timeout</param>
        /// <param name="readTimeout">Read-Timeout</param>
        /// <returns></returns>
        public Code WriteDeviceLock(bool enable, string password, int openTimeout = 800, int readTimeout = 1000)
        {
            int portHandle = 0;

            try
            {
                portHandle = Port.Open(PortType, PortAddress, openTimeout);
                if (portHandle > 0)
                {
                    Port.Config(portHandle, Baudrate.ToString());
                    // A null password throws and gives UnknownError. The bytes are sent as the
                    // message data.
                    var pw = ENC.GetBytes(password);
                    // The parameter byte is 1 to lock the device and 0 to release it.
                    _Prot.WriteMessage(portHandle, (byte)HLNTCommands.DeviceLock, (byte)(enable == true ? 1 : 0), pw);
                    BinaryResponse receiveObj = new BinaryResponse();
                    var resCode = _Prot.ReadMessage(portHandle, readTimeout, receiveObj);
                    if (resCode == Code.OK)
                    {
                        ReceiveID = (char)receiveObj.ID;
                        ReceiveAddress = receiveObj.Address;

                        if (receiveObj.Command == ((byte)HLNTCommands.DeviceLock | 0x80))
                        {
                            return resCode;
                        }
                        else
                        {
                            return Code.DataError;
                        }
                    }
                    else
                    {
                        return resCode;
                    }
                }
                else
                {
                    return Code.CouldNotConnect;
                }
            }
            catch (Exception)
            {
                return Code.UnknownError;
            }
            finally
            {
                if (portHandle > 0)
                {
                    Port.Close(portHandle);
                }
            }
        }

        #endregion EXECUTE Commands
    }
}
