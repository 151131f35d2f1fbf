/*
 * Models the HG2 as a LAN device reached over TCP. The constructor fixes the port type, timing,
 * capabilities and a default TCP port, and the read methods pass reusable data objects to the base
 * class's Read or ReadAsync, which return a status string. Measurement reads refill one cached
 * HG2MeasurementData instance. An identify read fills a fresh DeviceIdentify from the class's
 * static descriptors and the values the device reported.
 */
using AltaTix.Device;
using AltaTix.Interfaces.Enums;
using AltaTix.Interfaces.Interface;
using System.Threading.Tasks;

namespace AltaTix.Devices
{
    public class HG2 : DeviceBase
    {
        /// <summary>
        /// Created on the first measurement read or replaced by ApplyMeasureData; the same instance
        /// is then refilled and returned on every later read.
        /// </summary>
        protected HG2MeasurementData? _MeasureData = null;

        public static string DeviceName => "HG2";
        public static int Version => 1;
        public static int FirmwareId => 0x0401;
        public static string PortTypes => "LAN";

        public override string ProtocolName => "Hg2Protocol";
        public override IMeasureData? MeasureData => this._MeasureData;

        public override IDeviceIdentify? Identify { get; set; }
        public override IDeviceCharacteristic Characteristic { get; }


        public HG2Properties? Properties { get; set; }

        public HG2() : base()
        {
            this.PortType = InterfaceTyp.TCP;
            this.Timing = new Hg2Timing();
            this.Characteristic = new Hg2Characteristic();

            this.DefaultTcpPort = 6341;
        }

        public override IMeasureData? ReadMeasureData()
        {
            if(this._MeasureData == null)
                this._MeasureData = new HG2MeasurementData();

            this._MeasureData.Status = this.Read(this._MeasureData);
            // LastRead changes only on an "OK" status, so after a failed read it still shows the
            // time of the last good read while Status holds the failure text.
            if(this._MeasureData.Status == "OK")
                this._MeasureData.LastRead = DateTime.UtcNow;
            
            return this._MeasureData;
        }

        public override async Task<IMeasureData?> ReadMeasureDataAsync(IDeviceTiming timing)
        {
            if(this._MeasureData == null)
                this._MeasureData = new HG2MeasurementData();

            this._MeasureData.Status = await this.ReadAsync(this._MeasureData, timing);
            if(this._MeasureData.Status == "OK")
                this._MeasureData.LastRead = DateTime.UtcNow;
            
            return this._MeasureData;
        }

        public override async Task<string> ReadIdentifyAsync(IDeviceTiming timing)
        {
            try
            {
                var identify = new HG2Identify();
                string result = await this.ReadAsync(identify, timing);
                if(result == "OK")
                { 
                    Type type = this.GetType();
                    this.Identify = new DeviceIdentify();
                    // The descriptors are looked up by property name on the runtime type, so
                    // renaming DeviceName, FirmwareId or Version means these strings must change
                    // with them.
                    this.Identify.Name = type.GetStaticProperty<string>("DeviceName");
                    this.Identify.FirmwareId = type.GetStaticProperty<int>("FirmwareId");
                    this.Identify.Description = identify.Name;
                    this.Identify.Version = type.GetStaticProperty<int>("Version");
                    this.Identify.Address = this.GetAddress();
                    this.Identify.Serial = identify.Serial;
                    this.Identify.FirmwareVersion = IxlaViaMeasureAdapter<IxlaVia.DeviceBase.DeviceMeasurement>.GetFirmwareVersion(identify.Version);                   
                    this.Identify.Status = "OK";
                }
                return result;
            }
            catch(System.Exception ex)
            {
                // Failures, including transport errors, come back as the exception message instead
                // of being thrown.
                return ex.Message;
            }
        }

        public override void ApplyMeasureData(IMeasureData measureData)
        {
            // Throws InvalidCastException if given any other IMeasureData type.
            this._MeasureData = (HG2MeasurementData)measureData;
        }

        public override Task<string> UpdateFirmware(byte[] data)
        {
            throw new System.NotSupportedException();
        }
    }
}
