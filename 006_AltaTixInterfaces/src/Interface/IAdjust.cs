using AltaTix.Interfaces.Enums;

namespace AltaTix.Interfaces.Interface
{
    public enum CalibrationMode
    {
        Off = 0,
        BackAccess = 1,
        FrontAccess = 2
    }

    public interface IAdjust
    {
        MeasurePointType ValueType { get; } // MT_HumidityRel,

        /// <summary>
        /// Index of Entity in Databases of Adjusts
        /// </summary>
        int Index { get; set; }

        /// <summary>
        /// from GetAdjustInfo:
        /// c) Negativ Temperatur, relativer Wert
        /// d) DA Negative feuchte
        /// e) DA Negative pressure
        /// 
        /// AdjustMode Adjust_YES_NO_NULL
        /// Acquire Adjust_YES_NO_ONLY
        /// SetAcquired Adjust_Yes_NO_NULL
        /// ExportOnline Adjust_Yes_NO
        /// AdjustOnline Adjust_Yes_NO
        /// </summary>
        AdjustCharacteristic Characteristic { get;}

        IDevice Driver { get; set; }

        /// <summary>
        /// Readable Status description
        /// </summary>
        string Status { get; set; }

        //from read adjust info
        int FactoryAdjustCount { get; set; }
        // currentCalTime from the last adjust
        DateTime FactoryAdjustDate { get; set; }
        // calReference
        float[] FactoryAdjustRefs { get; set; }

        int UserAdjustCount { get; set; }
        // currentCalTime from the last adjust
        DateTime UserAdjustDate { get; set; }
        // calReference
        float[] UserAdjustRefs { get; set; }

        int MaxAcquireCount { get; set; }
        // Anzahl der Rohwerte (nicht verändern!)
        int AcquiredCount { get; set; }

        List<AcquiredItem> Acquired { get; set; }

        Task ReadAdjustInfoAsync();

        Task AcquireAsync(float referenceValue, float measuredValue);

        Task AdjustNullAsync();

        Task AdjustAsync();

        Task AdjustAsync(float referenceValue);

        Task ResetAdjustAsync();

        Task DeleteAcquiredAsync(int index);

        Task DeleteAcquiredAsync();
        Task SetCalibrationMode(CalibrationMode mode);

        void SetTemperature(float temperature);
    };
}
