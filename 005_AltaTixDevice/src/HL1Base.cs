/*
 * Base driver for the HL1 device family over USB at 19200 baud, and the port owner that
 * DeviceDataReader reads through. Like HF1, it keeps one lazily created measurement adapter that
 * both read paths refill. LastRead is updated in UTC only on an "OK" status. ReadIdentifyAsync
 * first performs a measurement read. On success it stores a combined device id and builds Identify
 * from the runtime type's static metadata plus the serial and firmware version just measured, and
 * failures surface as the returned status string.
 */
using IxlaVia.HL1;
using AltaTix.Device.Protocol;
using AltaTix.Interfaces.Classes;
using AltaTix.Interfaces.Enums;
using AltaTix.Interfaces.Interface;
using System;
using System.Threading.Tasks;
using System.Buffers;

namespace AltaTix.Device
{
    public class HL1Base : DeviceBase
    {


        /// <summary>
        /// Looked up together with FirmwareId and Version through GetStaticProperty on the runtime
        /// type when ReadIdentifyAsync builds Identify.
        /// </summary>
        public static string DeviceName => "HL1Base";

        public static int Version => 0;

        public static int FirmwareId => 0;
        public static string PortTypes => "USB";

        public static string IxlaViaId => "";
        public static int IxlaViaMinVersion => 0;

        /// <summary>
        /// Assigned by ReadIdentifyAsync from GetDeviceId after a successful read and keeps its
        /// initial value until then.
        /// </summary>
        public string IxlaViaIdentify { get; set; } = "";

        public override IDeviceIdentify? Identify { get; set; }

        public override IDeviceCharacteristic Characteristic { get; }

        public override string ProtocolName => "HL1Protocol";

        private HL1DeviceMeasureAdapter<HL1DeviceMeasurement>? _MeasureData;
        public override IMeasureData? MeasureData => _MeasureData;


        public HL1Base()
        {
            Characteristic = new HL1Characteristic();
            PortSettings = "19200,n,8,1";
            PortType = InterfaceTyp.USB;
            Timing = new HL1BaseTiming();    
        }        

        public override IMeasureData ReadMeasureData()
        {
            // Labelled "HL1" rather than with DeviceName, and kept across reads so callers holding
            // the adapter see each update.
            _MeasureData ??= new HL1DeviceMeasureAdapter<HL1DeviceMeasurement>(new HL1DeviceMeasurement(),"HL1"); // Initialize only once
            _MeasureData.Status = Read(_MeasureData);
            if (_MeasureData.Status == "OK")
            {
                // A failed read leaves the previous LastRead in place, so the timestamp only
                // advances on successful reads.
                _MeasureData.LastRead = DateTime.UtcNow;
            }
            return _MeasureData;
        }

        public override async Task<IMeasureData> ReadMeasureDataAsync(IDeviceTiming timing)
        {
            _MeasureData ??= new HL1DeviceMeasureAdapter<HL1DeviceMeasurement>(new HL1DeviceMeasurement(), "HL1"); // Initialize only once
            _MeasureData.Status = await ReadAsync(_MeasureData, timing);
            if (_MeasureData.Status == "OK")
            {
                _MeasureData.LastRead = DateTime.UtcNow;
            }
            return _MeasureData;
        }

        public override async Task<string> ReadIdentifyAsync(IDeviceTiming timing)
        {
            try
            {
                await ReadMeasureDataAsync(timing);

                if (_MeasureData!.Status == "OK")
                {
                    // Depends on the measurement just read, because the id ends with its device
                    // type.
                    IxlaViaIdentify = GetDeviceId();

                    Type type = GetType();   
                    // Unlike HF1, the version comes from the static Version property and the
                    // firmware version from the measurement.
                    Identify = new DeviceIdentify
                    {
                        Name = type.GetStaticProperty<string>(nameof(DeviceName)),
                        FirmwareId = type.GetStaticProperty<int>(nameof(FirmwareId)),
                        Version = type.GetStaticProperty<int>(nameof(Version)), //Device version
                        Address = GetAddress(),
                        Serial = _MeasureData.Serial,
                        FirmwareVersion = _MeasureData.FwVersion,
                        Status = "OK"
                    };
                    Identify.Description = Identify.Name;
                }

                return _MeasureData.Status;
            }
            catch (Exception ex)
            {
                // The exception message becomes the returned status, and Identify keeps its
                // previous value.
                return ex.Message;
            }
        }

        /// <summary>
        /// Concatenates the protocol's ReceiveId with the measured device type; if they print as
        /// "7" and "3", the result is "73", and with a protocol that is not HL1Protocol only the
        /// device type remains. Needs a prior read, since _MeasureData is dereferenced with the
        /// null-forgiving operator.
        /// </summary>
        protected string GetDeviceId()
        {
            string identify = "";
            if (Protocol is HL1Protocol protocol)
            {
                identify = protocol.ReceiveId.ToString();
            }
            return identify + _MeasureData!.DeviceType.ToString();

        }


        public override void ApplyMeasureData(IMeasureData measureData)
        {
            // Must be an adapter for HL1 measurements; any other IMeasureData implementation
            // throws InvalidCastException here.
            _MeasureData = (HL1DeviceMeasureAdapter<HL1DeviceMeasurement>)measureData;
        }

        public override async Task<string> UpdateFirmware(byte[] data)
        {
            throw new NotSupportedException();
        }

    }
}
