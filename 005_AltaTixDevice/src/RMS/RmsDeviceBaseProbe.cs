/*
 * Drives an RS485 probe. It reads measurements into a reused adapter, wraps writes in an
 * unlock-write-relock password sequence, and flashes firmware through the STM32 serial bootloader.
 * A firmware update parses Intel HEX text into a flash image, takes the port lock, sends a start
 * command at 19200 baud, switches to 115200 with even parity, then syncs, erases all pages, writes
 * 256-byte blocks and jumps to the application. Each bootloader step waits for a single
 * acknowledge byte. The password that lifted write protection is kept only until the relock that
 * follows the write.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.IO;
using System.Threading.Tasks;
using wDevicePortable.Driver.Status;
using AltaTix.Interfaces.Interface;
using wDevicePortable.Driver;

namespace AltaTix.Device.RMS
{
    public class RmsDeviceBaseProbe : RmsDeviceBase
    {
        #region Constants

        /// <summary>
        /// Returned by UpdateFirmware as soon as any bootloader step fails to receive a single 0x79
        /// acknowledge byte.
        /// </summary>
        const string ExceptionAcknowledgeStatus = "EXCEPTION_ACKNOWLEDGE";
        #endregion


        #region Private references

        /// <summary>
        /// Created on first read or replaced by ApplyMeasureData, then reused, so each read updates
        /// the same object's data and Status.
        /// </summary>
        RmsDeviceMeasureAdapter<wDevicePortable.Driver.Measurement.MeasurementData_Probe>
        _MeasureData;


        #endregion
        

        /// <summary>
        /// The new modifier hides the base class's static DeviceName. ReadMeasureData passes this
        /// name to the adapter it creates.
        /// </summary>
        public static new string DeviceName
        {
            get
            {

                return "RmsDeviceBaseProbe";
            }
        }

        public static int Version
        {
            get
            {
                return 0;
            }
        }

        public static int FirmwareId
        {
            get
            {
                return 0;
            }
        }

        public static new string PortTypes
        {
            get
            {
                return "USB";
            }
        }

        public override IMeasureData MeasureData
        {
            get => _MeasureData;
        }

        public override string ProtocolName
        {
            get { return "RoModbusRtuProtocol"; }
        }

        /// <summary>
        /// Flash offset of the image. ReadHexFile subtracts it from each HEX address to find the
        /// index into its buffer.
        /// </summary>
        protected virtual int AppStartAddress
        {
            get
            {
                return 0x08000000;
            }
        }
        protected virtual int FirmwareBlockSize
        {
            get
            {
                return 256;
            }
        }
        /// <summary>
        /// Page size × page count gives the ReadHexFile buffer size: 128 × 256 = 32768 bytes.
        /// </summary>
        protected virtual int FirmwarePageSize
        {
            get
            {
                return 128;
            }
        }
        protected virtual int FirmwarePageCount
        {
            get
            {
                return 256;
            }
        }

        /// <summary>
        /// Set only when EnsureProtectionDisabled actually lifted protection, and read by
        /// ReactivateProtection to decide whether to relock.
        /// </summary>
        private string _ProtectionPassword = "";
        const int NormalBaudrate = 19200;
        const int FastBaudrate = 115200;

        public RmsDeviceBaseProbe()
        {
            Timing = new RmsProbeDeviceTiming();
            PortType = Interfaces.Enums.InterfaceTyp.RS485;
        }

        /// <summary>
        /// Any other IMeasureData type is ignored, and the current adapter stays in place.
        /// </summary>
        public override void ApplyMeasureData(IMeasureData measureData)
        {
            if (measureData is RmsDeviceMeasureAdapter<wDevicePortable.Driver.Measurement.MeasurementData_Probe> typedData)
            {
                _MeasureData = typedData;
            }
        }

        public override IMeasureData ReadMeasureData()
        {
            if(_MeasureData == null)
            {
                _MeasureData = new RmsDeviceMeasureAdapter<wDevicePortable.Driver.Measurement.MeasurementData_Probe>(
                    new wDevicePortable.Driver.Measurement.MeasurementData_Probe(), DeviceName);
            }
            // Status receives the result string of the read, so callers see failures on the
            // returned object instead of as an exception.
            _MeasureData.Status = Read(_MeasureData);
            return _MeasureData;
        }

        public override async Task<IMeasureData> ReadMeasureDataAsync(IDeviceTiming timing)
        {
            // Unlike ReadMeasureData, this path creates the adapter with an empty name.
            if (_MeasureData == null)
            {
                _MeasureData = new RmsDeviceMeasureAdapter<wDevicePortable.Driver.Measurement.MeasurementData_Probe>(
                    new wDevicePortable.Driver.Measurement.MeasurementData_Probe(), "");
            }
            _MeasureData.Status = await ReadAsync(_MeasureData, timing);
            return _MeasureData;
        }


        /// <summary>
        /// Protection is relocked even when the write fails. The write is skipped if unlocking did
        /// not return "OK", and that unlock result is then returned.
        /// </summary>
        public override async Task<string> WriteAsync(IWriteable deviceData, string password)
        {
            var result = await EnsureProtectionDisabled(password);

            if (result == "OK")
                result = await WriteAsync(deviceData);

            await ReactivateProtection();

            return result;
        }

        /// <summary>
        /// The stored password is cleared first, so a password from an earlier call cannot trigger
        /// a relock. Returns "OK" without writing when the device has no write protection, or when
        /// the status read gives false or null.
        /// </summary>
        async Task<string> EnsureProtectionDisabled(string password)
        {
            var result = "OK";
            _ProtectionPassword = "";

            if (this.Characteristic.WriteProtection)
            {
                var isProtected = await IsWriteProtected();

                if (isProtected == true)
                {
                    result = await SetDeviceProtectionAsync(false, password);
                    
                    if (result == "OK")
                        _ProtectionPassword = password;              
                }
            }
            return result;
        }

        async Task<string> ReactivateProtection()
        {
          
            if (!string.IsNullOrEmpty(_ProtectionPassword))
            {
                return await SetDeviceProtectionAsync(true, _ProtectionPassword);
            }
            return "OK";
        }

        /// <summary>
        /// The bytes are decoded as UTF-8 Intel HEX text. ReadHexFile returns an image whose length
        /// is a multiple of the block size, so 4096 bytes gives 4096 / 256 = 16 blocks.
        /// </summary>
        public override async Task<string> UpdateFirmware(byte[] data)
        {
            string firmwareData = System.Text.Encoding.UTF8.GetString(data);

            byte[] fwData = ReadHexFile(firmwareData);
            if (fwData == null)
                return "ParameterError";

            int maxBlockCount = (int)System.Math.Ceiling((double)fwData.Length / FirmwareBlockSize);
            int blockCount = 0;

            string resourceName = this.GetPortName();
            // Everything after the lock is inside try/finally, so every return path restores the
            // normal port settings, closes the driver and releases the lock.
            if (!await this.Lock.RequestResourceAsync(resourceName, this.Timing.ResourceTimeout))
            {
                return $"Error {1}: Resource {this.PortDriver.Address} not available";
            }
            try
            {
                // The start command goes out at 19200 baud with no parity. Only a nonzero
                // UpdateState stops the update at this point.
                var normalSetting = $"{NormalBaudrate},n,8,1";
                this.PortDriver.Settings = normalSetting;
                this.PortDriver.SetConfig(normalSetting);
                var startCmd = new AltaTix.Devices.RmsProbeInitFirmwareUpdate();
                await TransceiveAsync(startCmd, Timing.Retries);
                if (startCmd.UpdateState != 0) //(8.8.6.1.1.3.1)
                    return "Firmware-update command failed";

                // The bootloader phase then runs at 115200 baud with even parity. The one-second
                // delay gives the device time before the 0x7F sync byte, which the bootloader uses
                // to detect the baud rate.
                var fastSeting = $"{FastBaudrate},e,8,1";
                this.PortDriver.Settings = fastSeting;
                this.PortDriver.SetConfig(fastSeting);
                await Task.Delay(1000);


                MemoryStream ms = new MemoryStream();
                ms.Write((byte)0x7F);
                await this.PortDriver.WriteAsync(ms);
                if (!await CheckACK(500))
                    return ExceptionAcknowledgeStatus;

                await SendBootloaderCommand(wDevicePortable.Driver.FirmwareUpdate.FirmwareUpdateData_Clip.STM32BootloaderCmd.ErasePages);
                if (!await CheckACK(100)) //(8.8.7.1.3.1.1.1.1)
                    return ExceptionAcknowledgeStatus;

                // Erase frame: the page count minus one (0x00, 0xFF for 256 pages), then every
                // page number as a 2-byte big-endian value, then an XOR checksum byte. That is 2 +
                // 512 + 1 = 515 bytes.
                List<byte> command = new List<byte>() { 0x00, (byte)(FirmwarePageCount - 1) }; //(8.8.7.1.3.1.2.1)
                for (int pageIndex = 0; pageIndex < FirmwarePageCount; pageIndex++)
                {
                    // BitConverter gives little-endian bytes on little-endian hosts, and Reverse
                    // turns them big-endian. Page 3 becomes 0x00, 0x03.
                    command.AddRange(BitConverter.GetBytes((ushort)pageIndex).Reverse());
                }
                command.Add(0x00); //checksum
                byte[] eraseCommand = command.ToArray();
                // The last byte starts at 0 and collects the XOR of every byte before it.
                for (int i = 0; i < eraseCommand.Length - 1; i++)
                {
                    eraseCommand[eraseCommand.Length - 1] ^= eraseCommand[i];
                }
                ms = new MemoryStream(eraseCommand);
                await this.PortDriver.WriteAsync(ms);
                // The erase gets a 5000 timeout, far longer than the other steps.
                if (!await CheckACK(5000)) //(8.8.7.1.3.1.2.2.1.1)
                    return ExceptionAcknowledgeStatus;

                for (int blockCmd = 0; blockCmd < maxBlockCount; blockCmd++)
                {
                    await SendBootloaderCommand(wDevicePortable.Driver.FirmwareUpdate.FirmwareUpdateData_Clip.STM32BootloaderCmd.WriteMemory);
                    if (!await CheckACK(100)) //(8.8.7.1.3.1.1.1.1)
                        return ExceptionAcknowledgeStatus;

                    // Each block is addressed from a fixed 0x08000000 base, so block 2 goes to
                    // 0x08000200. The 4 address bytes are sent big-endian with an XOR checksum.
                    int blockAddr = 0x08000000 + blockCmd * FirmwareBlockSize;
                    eraseCommand = new byte[4 + 1];
                    System.Array.Copy(BitConverter.GetBytes(blockAddr).Reverse().ToArray(), eraseCommand, 4);
                    for (int i = 0; i < eraseCommand.Length - 1; i++)
                    {
                        eraseCommand[eraseCommand.Length - 1] ^= eraseCommand[i];
                    }
                    ms = new MemoryStream(eraseCommand);
                    await this.PortDriver.WriteAsync(ms);
                    if (!await CheckACK(100)) //(8.8.7.1.3.1.2.2.1.1)
                        return ExceptionAcknowledgeStatus;

                    // The remaining byte count is capped at one block. The length byte is count −
                    // 1, so a full 256-byte block sends 0xFF, followed by the data and then the
                    // XOR of the length and data bytes.
                    int checksize = fwData.Length - blockCmd * FirmwareBlockSize;
                    checksize = Math.Min(checksize, FirmwareBlockSize);
                    byte[] writeCommand = new byte[1 + checksize + 1];
                    writeCommand[0] = (byte)(checksize - 1);
                    Array.Copy(fwData, blockCmd * FirmwareBlockSize, writeCommand, 1, checksize); //(8.8.7.1.3.1.3.1)
                    for (int i = 0; i < writeCommand.Length - 1; i++)
                    {
                        writeCommand[writeCommand.Length - 1] ^= writeCommand[i];
                    }
                    ms = new MemoryStream(writeCommand);
                    await this.PortDriver.WriteAsync(ms);
                    if (!await CheckACK(500)) //(8.8.7.1.3.1.3.1.1.1)
                        return ExceptionAcknowledgeStatus;
                    blockCount++;
                    // Progress is reported once per acknowledged block as (done, total).
                    OnUpdateProgress(blockCount, maxBlockCount);
                }

                //start user application
                await SendBootloaderCommand(wDevicePortable.Driver.FirmwareUpdate.FirmwareUpdateData_Clip.STM32BootloaderCmd.Go);
                if (!await CheckACK(100)) //(8.8.7.1.3.1.4.1)
                    return ExceptionAcknowledgeStatus;
                // The jump address 0x08000000 is sent big-endian, followed by its XOR checksum
                // 0x08 ^ 0 ^ 0 ^ 0 = 0x08.
                byte[] jumpCommand = new byte[] { 0x08, 0x00, 0x00, 0x00, 0x08 }; //8.8.7.1.3.1.4.2 (Address) + (8.8.7.1.3.1.4.3) (Checksum)
                ms = new MemoryStream(jumpCommand);
                await this.PortDriver.WriteAsync(ms);
                if (!await CheckACK(100)) //(8.8.7.1.3.1.4.1)
                    return ExceptionAcknowledgeStatus;
                OnUpdateProgress(maxBlockCount, maxBlockCount);
                return "OK";
            }
            catch (Exception e)
            {
                // Exceptions are turned into an error string, so callers see failures as returned
                // text.
                return "FirmwareUpdate Error: " + e.Message;
            }
            finally
            {
                var setting = $"{NormalBaudrate},n,8,1";
                this.PortDriver.Settings = setting;
                this.PortDriver.SetConfig(setting);
                // After an update, the shared Timing object keeps a receive timeout of 20000.
                Timing.ReceiveTimeout1 = 20000;
                this.CloseDriver();
                this.Lock.ReleaseResource(resourceName);
            }
        }
        /// <summary>
        /// Parses Intel HEX text into an image and returns null on a bad line, a missing end
        /// record, or any exception. That covers an empty line, which makes fline[0] throw, and a
        /// data address outside the buffer.
        /// </summary>
        private byte[] ReadHexFile(string firmwareData)
        {
            try
            {
                bool endTagFound = false;
                int currentaddress = 0;
                int AddressExtension = 0;
                byte[] fwData = new byte[FirmwarePageCount * FirmwarePageSize];

                using (StringReader sr = new StringReader(firmwareData))
                {
                    // The buffer is pre-filled with 0xFF, so bytes that no record covers are sent
                    // as 0xFF.
                    for (int i = 0; i < fwData.Length; i++)
                        fwData[i] = 255;
                    while (sr.Peek() >= 0)
                    {
                        string fline = sr.ReadLine();
                        // Parsing stops at the first line that lacks the ':' prefix or has fewer
                        // than 11 characters. Without a later end record, this leads to null.
                        if (fline[0] != ':' || fline.Length < 11)
                            break;

                        // Characters 7–8 hold the record type. 01 is the end record, 04 sets the
                        // upper 16 address bits, and 00 carries data.
                        if (fline.Substring(7, 2) == "01")
                        {
                            endTagFound = true;
                            break;
                        }

                        if (fline.Substring(7, 2) == "04") //High 4 BYTE des lokalen Adressbereiches
                            AddressExtension = System.Convert.ToInt32(fline.Substring(9, 4), 16) * 0x10000;

                        if (fline.Substring(7, 2) == "00")
                        {
                            // The address is the 16-bit field at characters 3–6 plus the
                            // extension. The byte count is at characters 1–2, and the data pairs
                            // start at character 9.
                            currentaddress = AddressExtension + System.Convert.ToInt32(fline.Substring(3, 4), 16);

                            // Wieviele BYTE's aus der Zeile lesen
                            int pointer = System.Convert.ToInt32(fline.Substring(1, 2), 16);

                            // Daten aus der Zeile lesen
                            for (int i = 0; i < pointer; i++)
                            {
                                int getdata = System.Convert.ToInt32(fline.Substring(i * 2 + 9, 2), 16);
                                fwData[currentaddress - AppStartAddress] = System.Convert.ToByte(getdata);
                                currentaddress++;
                            }
                        }
                    }
                    if (endTagFound)
                    {
                        // The length comes from the end address of the last data record, rounded
                        // up to the block size. If that record ends at 0x08001234, the offset is
                        // 4660, ceil(4660 / 256) = 19, and 4864 bytes are returned.
                        int BytesToSend = System.Convert.ToInt32((Math.Ceiling((double)(currentaddress - AppStartAddress) / FirmwareBlockSize))) * FirmwareBlockSize;
                        byte[] sendData = new byte[BytesToSend];
                        Array.Copy(fwData, 0, sendData, 0, BytesToSend);
                        return sendData;
                    }
                    return null;
                }
            }
            catch (Exception)
            {
                return null;
            }
        }
        /// <summary>
        /// The port timeout is changed only for this read and restored in finally, even if
        /// ReadAsync throws.
        /// </summary>
        private async Task<bool> CheckACK(int timeout)
        {
            int tempTimeout = this.PortDriver.ReceiveTimeout1;
            this.PortDriver.ReceiveTimeout1 = timeout;
            int length;
            MemoryStream ms;

            try
            {
                ms = await this.PortDriver.ReadAsync();
                length = (int)ms.Length;
            }
            finally
            {
                this.PortDriver.ReceiveTimeout1 = tempTimeout;
            }

            // Succeeds only on exactly one byte equal to 0x79. An empty reply, a different byte or
            // extra bytes all count as failure.
            if (length != 1 || ms.ReadBYTE() != 0x79)
                return false;
            return true;
        }
        /// <summary>
        /// Sends the command byte followed by its bitwise complement cut to one byte. A value 0x12
        /// would go out as 0x12, 0xED.
        /// </summary>
        private async Task SendBootloaderCommand(wDevicePortable.Driver.FirmwareUpdate.FirmwareUpdateData_Clip.STM32BootloaderCmd cmd)
        {
            MemoryStream ms = new MemoryStream();
            ms.Write((byte)cmd);
            ms.Write((byte)~(int)cmd);
            await this.PortDriver.WriteAsync(ms);
        }


        public override async Task<bool?> GetDeviceProtectionAsync()
        {
            // Returns false without reading the device when it has no write protection.
            if (!this.Characteristic.WriteProtection)
                return false;
            else
                return await IsWriteProtected(); 
        }

        /// <summary>
        /// Reads the status record through a read-only adapter. Returns null when the read result
        /// is anything but "OK".
        /// </summary>
        protected async Task<bool?> IsWriteProtected()
        {
            StatusData_HC2A status = new StatusData_HC2A();

            bool? result = null;

            IReadable readOnly = new RmsDeviceReadOnlyAdapter<StatusData_HC2A>(status);

            string r = await ReadAsync(readOnly);
            if (r == "OK")
            {
                result = ((StatusData)status).WriteProtected;
            }
            return result;      
        }

        /// <summary>
        /// Returns "NoChange" when the device is already in the requested state or its state could
        /// not be read (null).
        /// </summary>
        public override async Task<string> SetDeviceProtectionAsync(bool status, string password)
        {
            var result = "NoChange";

            var isProtected = await GetDeviceProtectionAsync();
            
            if (isProtected == false && status == true)
            {
                var ss = new wDevicePortable.Driver.Password.PasswordSet();
                ((wDevicePortable.Driver.Password.PasswordData)ss).Password = password;
                var wss = new AltaTix.Devices.Adapter.RmsDeviceWriteOnlyAdapter<wDevicePortable.Driver.Password.PasswordSet>(ss);
                result = await WriteAsync(wss);
            }
            else if (isProtected == true && status == false)
            {
                var cs = new wDevicePortable.Driver.Password.PasswordReset();
                ((wDevicePortable.Driver.Password.PasswordData)cs).Password = password;
                var wcs = new AltaTix.Devices.Adapter.RmsDeviceWriteOnlyAdapter<wDevicePortable.Driver.Password.PasswordReset>(cs);
                result = await WriteAsync(wcs);

                // After the reset write, protection is read again. If it is still on, the result
                // becomes "PasswordError", whatever the write returned.
                var checkIfProtected = await GetDeviceProtectionAsync();

                if (checkIfProtected == true)
                {
                    result = "PasswordError";
                }
            }
            return result;
        }
    }
}
