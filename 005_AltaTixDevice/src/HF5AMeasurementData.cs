/*
 * Parses a measurement response into MeasureValues, which ReadObject also exposes. A leading byte
 * says whether data is present; if it is, a serial, a count and that many records follow, and
 * otherwise the existing values are set to NaN.
 */
using System.IO;
using AltaTix.Interfaces.Classes;
using AltaTix.Interfaces.Enums;
using System.Collections.Generic;
using System.ComponentModel;
using AltaTix.Device;

namespace AltaTix.Device
{
    [DisplayName("HF5A Measurement Data")]
    public class HF5AMeasurementData : NfcMeasurementBase
    {
        private const int MinimumPayloadLength = sizeof(byte);

        public override byte[] ReadCommand => new byte[] { 0x01, 0x01 };

        public override object ReadObject { get => MeasureValues; }

        public override void DeSerialize(MemoryStream data)
        {
            byte displayHasData = data.ReadBYTE();
            if (displayHasData > 0)
            {
                // A fresh list replaces the old one on every read with data, so earlier values are
                // not merged in.
                MeasureValues = new List<MeasureValue>();
                uint serial = data.ReadUInt();
                byte numberOfMeasurements = data.ReadBYTE();
                // One sensor object is shared by every value from this read.
                MeasureSensor ms = new MeasureSensor()
                {
                    SensorName = "HC2/HCD",
                    Serial = (int)serial
                };
                // Each record is a point type byte, a flag byte and a float; with a count of 0 the
                // new list stays empty.
                for (int i = 0; i < numberOfMeasurements; i++)
                {
                    MeasurePointType pointID = (MeasurePointType)data.ReadBYTE();
                    byte flag = data.ReadBYTE();
                    float val = data.ReadFloat();
                    MeasureValues.Add(new MeasureValue()
                    {
                        MeasurePointType = pointID,
                        Value = val,
                        Flag = flag,
                        Sensor = ms
                    });
                }
            }
            else
            {
                InvalidateAllMeasureValues();
            }
        }

        private void InvalidateAllMeasureValues()
        {
            foreach (MeasureValue val_i in MeasureValues)
            {
                val_i.Value = float.NaN;
            }
        }

    }
}
