/*
 * Driver for the CP11 on an RS232 port using AzProtocol, shaped like the CL11 driver. It offers
 * settings and logging only: MeasureData is null and both measurement reads throw
 * NotSupportedException. Identification sends the CL11 version request and, on "OK", fills
 * DeviceIdentify from static metadata with a fixed serial and firmware version.
 */
using AzDevice;
using AzDevice.CL11;
using AzDevice.CP11;
using AltaTix.Device.Protocol;
using AltaTix.Interfaces.Classes;
using AltaTix.Interfaces.Enums;
using AltaTix.Interfaces.Interface;
using System;
using System.Collections.Generic;
using System.Threading.Tasks;

namespace AltaTix.Device
{
    public class CP11 : DeviceBase
    {
        /// <summary>
        /// Read by reflection under these exact names during identification.
        /// </summary>
        public static string DeviceName => "CP11";
        public static int Version => 1;
        public static int FirmwareId => 1023;
        public static string PortTypes => "RS232";

        public override IDeviceIdentify Identify { get; set; }
        public override IDeviceCharacteristic Characteristic { get; }
        public override string ProtocolName => "AzProtocol";
        public override IMeasureData MeasureData => null;
        public CP11LogSettings Properties { get; set; }
        public CP11Logging Logging { get; set; }

        public CP11() 
            : base()
        {
            Characteristic = new CP11Characteristic();
            // 19200 baud, no parity, 8 data bits, 1 stop bit.
            PortSettings = "19200,n,8,1";
            PortType = InterfaceTyp.RS232;
            Timing = new HL1BaseTiming();
        }

        public override void InitAdjust()
        {
            // No adjustments are offered.
            Adjust = new List<IAdjust>();
        }

        public override IMeasureData ReadMeasureData()
        {
            throw new NotSupportedException();
        }

        public override Task<IMeasureData> ReadMeasureDataAsync(IDeviceTiming timing)
        {
            throw new NotSupportedException();
        }

        public async override Task<string> ReadIdentifyAsync(IDeviceTiming timing)
        {
            try
            {
                // Uses the CL11 version object; a reply only confirms that the device is there,
                // because nothing from it is used.
                CL11Version version = new CL11Version();
                string rx = await ReadAsync(version, timing);
                if (rx == "OK")
                {
                    var thisType = this.GetType();
                    string name = thisType.GetStaticProperty<string>("DeviceName");
                    int firmwareId = thisType.GetStaticProperty<int>("FirmwareId");

                    Identify = new DeviceIdentify();
                    Identify.Name = name;
                    Identify.FirmwareId = firmwareId;
                    Identify.Description = Identify.Name;
                    Identify.Version = 1;
                    Identify.Address = GetAddress();
                    Identify.Serial = 0;
                    Identify.FirmwareVersion = 256;

                    Identify.Status = "OK";
                }

                return rx;
            }
            catch (Exception ex)
            {
                // Errors are returned as their message, so callers must compare the result with
                // "OK".
                return ex.Message;
            }
        }

        public override void ApplyMeasureData(IMeasureData measureData)
        {
        }

        public override async Task<string> UpdateFirmware(byte[] data)
        {
            throw new NotSupportedException();
        }
    }
}
