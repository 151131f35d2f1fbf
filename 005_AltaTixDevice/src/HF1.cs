/*
 * Drives the HF1 device over RS232 at 9600 baud with no parity, 8 data bits and one stop bit.
 * Synchronous and asynchronous reads both fill one lazily created measurement adapter. They stamp
 * LastRead in UTC only when the status is "OK". ReadIdentifyAsync reuses that read, then builds
 * the identity from the class's static metadata and the measured serial number. Adjustment goes
 * through a single humidity adjuster set up by InitAdjust, whose reference range matches the two
 * limited reference values.
 */
using AzDevice.HF1;
using AltaTix.Device;
using AltaTix.Interfaces.Classes;
using AltaTix.Interfaces.Enums;
using AltaTix.Interfaces.Interface;
using System;
using System.Collections.Generic;
using System.Threading.Tasks;

namespace AltaTix.Device
{
    /// <summary>
    /// Hardware abstraction layer implementation for HF1 (AzProtocol variant).
    /// </summary>
    public class HF1 : DeviceBase
    {

        /// <summary>
        /// Read together with FirmwareId through GetStaticProperty on the runtime type when
        /// ReadIdentifyAsync builds Identify.
        /// </summary>
        public static string DeviceName => "HF1";

        public static int Version => 1;

        public static int FirmwareId => 1020;

        public static string PortTypes => "RS232";

        public static string IxlaViaId => "";


        public override IDeviceIdentify? Identify { get; set; }

        public override IDeviceCharacteristic Characteristic { get; }

        public override string ProtocolName => "AzProtocol";

        private HF1DeviceMeasureAdapter<HF1MeasureData>? _MeasureData;
        public override IMeasureData? MeasureData => _MeasureData;

        /// <summary>
        /// A new two-entry list is built on every get: 35 %rh and 80 %rh, the same values as the
        /// adjuster's RefMinValue and RefMaxValue.
        /// </summary>
        public override List<MeasureReferenceValue>? LimitedReferenceValues =>
            [
                new MeasureReferenceValue("35.00%rh",35.0f),
                new MeasureReferenceValue("80.00%rh",80.0f)
            ];

        public HF1DeviceProperties? Properties { get; set; }

        public HF1()
        {
            Characteristic = new HF1Characteristic();
            PortSettings = "9600,n,8,1";
            PortType = InterfaceTyp.RS232;
            Timing = new HF1Timing();
        }

        public override void InitAdjust()
        {
            // Replaces any earlier adjuster list and hands this device to the adjuster through
            // Driver.
            Adjust =
            [
                new Hf1HumiAdjust() { Driver = this }
            ];
        }

        public override IMeasureData ReadMeasureData()
        {
            // Created on first use and then kept, so later reads update the same object that
            // callers may already hold.
            _MeasureData ??= new HF1DeviceMeasureAdapter<HF1MeasureData>(new HF1MeasureData(), DeviceName);

            _MeasureData.Status = Read(_MeasureData);
            // A failed read leaves the previous LastRead untouched, so the timestamp only advances
            // on successful reads.
            if (_MeasureData.Status == "OK")
            {
                _MeasureData.LastRead = DateTime.UtcNow;
            }
            return _MeasureData;
        }

        public override async Task<IMeasureData> ReadMeasureDataAsync(IDeviceTiming timing)
        {
            _MeasureData ??= new HF1DeviceMeasureAdapter<HF1MeasureData>(new HF1MeasureData(), DeviceName);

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

                // Status holds the result of the read just made; Identify is replaced only when it
                // is "OK".
                if (_MeasureData!.Status == "OK")
                {
                    Type type = GetType();
                    // Version is fixed at 1 and FirmwareVersion at 0 rather than taken from the
                    // device; only the serial comes from the measurement.
                    Identify = new DeviceIdentify
                    {
                        Name = type.GetStaticProperty<string>(nameof(DeviceName)),
                        FirmwareId = type.GetStaticProperty<int>(nameof(FirmwareId)),
                        Version = 1, //Device version
                        Address = GetAddress(),
                        Serial = _MeasureData.Serial,
                        FirmwareVersion = 0,
                        Status = "OK"
                    };
                    Identify.Description = Identify.Name;
                }

                return _MeasureData!.Status;
            }
            catch (Exception ex)
            {
                // Errors come back as the message string instead of being thrown, and Identify
                // keeps its previous value.
                return ex.Message;
            }
        }

        public override void ApplyMeasureData(IMeasureData measureData)
        {
            // Must be an adapter for HF1 measurements; any other IMeasureData implementation
            // throws InvalidCastException here.
            _MeasureData = (HF1DeviceMeasureAdapter<HF1MeasureData>)measureData;
        }

        public override async Task<string> UpdateFirmware(byte[] data)
        {
            throw new NotSupportedException();
        }

    }
}
