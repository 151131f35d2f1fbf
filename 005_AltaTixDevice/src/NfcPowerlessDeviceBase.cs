/*
 * Drives powerless NFC devices that support identification and plain writes only; measurement
 * reads, firmware update and ApplyMeasureData all throw. ReadIdentifyAsync reads a factory record,
 * builds Identify from it and stores the display and RS485 availability flags; nothing is changed
 * when the read fails. WriteAsync ignores the password and writes directly.
 */
using AltaTix.Interfaces.Interface;

namespace AltaTix.Device
{
    public class NfcPowerlessDeviceBase : DeviceBase
    {
        public static string DeviceName => "NfcPowerlessDeviceBase";
        public static int Version => 0;
        public static int FirmwareId => 0;
        public static string PortTypes => "NfcPowerless";
        public override string ProtocolName => "NfcPowerlessProtocol";

        private HF5AMeasurementData? _MeasureData;
        public override IMeasureData? MeasureData => _MeasureData;

        public override IDeviceIdentify? Identify { get; set; }

        public bool DisplayAvailable { get; set; }
        public bool RS485Available { get; set; }

        public override IDeviceCharacteristic? Characteristic => throw new NotImplementedException();

        public NfcPowerlessDeviceBase()
        {
            Timing = new NfcTiming();
            PortType = Interfaces.Enums.InterfaceTyp.NfcPowerless;
            PortSettings = "115200,n,8,1";
        }

        public override async Task<string> ReadIdentifyAsync(IDeviceTiming timing)
        {
            HF5APowerlessFactory identify = new();
            string result = await ReadAsync(identify, timing);
            if (result == "OK")
            {
                Type type = GetType();
                Identify = new DeviceIdentify()
                {
                    Name = type.GetStaticProperty<string>("DeviceName"),
                    Serial = (int)identify.Serial,
                    Version = identify.DriverVersion + 100,
                    FirmwareId = (int)identify.FirmwareVersion,
                    Address = GetAddress(),
                    FirmwareVersion = (identify.MayorVersion << 8) + identify.MinorVersion,
                    Status = "OK"
                };
                // These flags are only updated after a successful identify read.
                DisplayAvailable = identify.DisplayAvailable;
                RS485Available = identify.RS485Available;
            }
            return result;
        }

        public override async Task<string> WriteAsync(IWriteable deviceData, string password)
        {
            return await WriteAsync(deviceData);
        }

        public override IMeasureData ReadMeasureData()
        {
            throw new NotSupportedException();
        }

        public override Task<IMeasureData> ReadMeasureDataAsync(IDeviceTiming timing)
        {
            throw new NotSupportedException();
        }

        public override Task<string> UpdateFirmware(byte[] data)
        {
            throw new NotSupportedException();
        }

        public override void ApplyMeasureData(IMeasureData measureData)
        {
            throw new NotImplementedException();
        }
    }
}
