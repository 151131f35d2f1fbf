/*
 * Driver for the CF1 device on an RS232 port using AzProtocol. Measurement reads fill one lazily
 * created adapter that is reused on every read, and LastRead is stamped only when a read returns
 * "OK". Identification runs a measurement read and, if it succeeds, builds DeviceIdentify from the
 * class's static metadata and the serial in the measured data. Firmware update throws
 * NotSupportedException.
 */
using AzDevice;
using AzDevice.CF1;
using AltaTix.Device.Protocol;
using AltaTix.Interfaces.Classes;
using AltaTix.Interfaces.Enums;
using AltaTix.Interfaces.Interface;
using System;
using System.Collections.Generic;
using System.Threading.Tasks;

namespace AltaTix.Device
{
    public class CF1 : DeviceBase
    {
        /// <summary>
        /// ReadIdentifyAsync reads DeviceName and FirmwareId by reflection using these exact names,
        /// so renaming either one breaks identification.
        /// </summary>
        public static string DeviceName => "CF1";
        public static int Version => 1;
        public static int FirmwareId => 1021;
        public static string PortTypes => "RS232";
        public static string IxlaViaId => "";

        public override IDeviceIdentify Identify { get; set; }
        public override IDeviceCharacteristic Characteristic { get; }
        public override string ProtocolName => "AzProtocol";
        public override IMeasureData MeasureData => _MeasureData;
        public AzDevice.CF1.CF1Properties Properties { get; set; }

        private CF1DeviceMeasureAdapter<CF1MeasureData> _MeasureData;

        public CF1()
            : base()
        {
            // Characteristic has only a getter, so the constructor is the only place it can be
            // assigned.
            Characteristic = new HF1Characteristic();
            // Port string format is baud, parity, data bits, stop bits: 9600 baud, no parity, 8
            // data bits, 1 stop bit.
            PortSettings = "9600,n,8,1";
            PortType = InterfaceTyp.RS232;
            Timing = new HL1BaseTiming();
        }

        public override void InitAdjust()
        {
            Adjust = new List<IAdjust>(); 
            // The adjust list holds a single humidity adjustment that links back to this driver.
            Adjust.Add(new Hf1HumiAdjust() { Driver = this });
        }

        public override IMeasureData ReadMeasureData()
        {
            // Created on first use and then reused, so callers holding the returned object see
            // later reads update it in place.
            if (_MeasureData == null)
            {
                _MeasureData = new CF1DeviceMeasureAdapter<CF1MeasureData>(new CF1MeasureData(), DeviceName);
            }

            // Read fills the adapter and returns a status string; after a failed read the previous
            // LastRead stays.
            _MeasureData.Status = base.Read(_MeasureData);
            if (_MeasureData.Status == "OK")
            {
                _MeasureData.LastRead = DateTime.UtcNow;
            }

            return _MeasureData;
        }

        public async override Task<IMeasureData> ReadMeasureDataAsync(IDeviceTiming timing)
        {
            if (_MeasureData == null)
            {
                _MeasureData = new CF1DeviceMeasureAdapter<CF1MeasureData>(new CF1MeasureData(), DeviceName);
            }

            _MeasureData.Status = await base.ReadAsync(_MeasureData, timing);
            if (_MeasureData.Status == "OK")
            {
                _MeasureData.LastRead = DateTime.UtcNow;
            }

            return _MeasureData;
        }

        public async override Task<string> ReadIdentifyAsync(IDeviceTiming timing)
        {
            try
            {
                // Identification depends on the measurement read, which supplies the serial; if
                // the status is not "OK", the existing Identify is left unchanged.
                await ReadMeasureDataAsync(timing);
                if (_MeasureData.Status == "OK")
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
                    Identify.Serial = _MeasureData.Serial;
                    Identify.FirmwareVersion = 0;

                    Identify.Status = "OK";
                }

                return _MeasureData.Status;
            }
            catch (Exception ex)
            {
                // Exceptions are returned as their message in place of a status string, so callers
                // must compare the result with "OK".
                return ex.Message;
            }
        }

        public override void ApplyMeasureData(IMeasureData measureData)
        {
            // The cast only accepts the adapter type this class creates; any other IMeasureData
            // implementation throws InvalidCastException.
            _MeasureData = (CF1DeviceMeasureAdapter<CF1MeasureData>)measureData;
        }

        public override async Task<string> UpdateFirmware(byte[] data)
        {
            throw new NotSupportedException();
        }
    }
}
