/*
 * Base for sensor adjustment objects. It holds the adjustment info that subclasses load from a
 * device: factory and user adjust counts, dates, reference arrays and acquired points. It also
 * sends read and write items through Driver. Every read or write stores the driver's returned
 * string in Status, and subclasses check Status against "OK" before running their next step. Read
 * helpers hand the driver a cloned timing. Write helpers swap Driver.Timing for the duration of
 * the write and then put the previous timing back.
 */
using System;
using System.Threading.Tasks;
using System.Collections.Generic;
using AltaTix.Interfaces.Interface;
using AltaTix.Interfaces.Enums;
using AltaTix.Interfaces.Classes;

namespace AltaTix.Device
{
    public abstract class AdjustBase : IAdjust
    {
        protected const int DeleteAllIndex = 255;
        protected const int AdjustTimeout = 8000;
        /// <summary>
        /// Hc2AdjustBase.ResetAdjustTimeout returns this value unless a subclass overrides it.
        /// </summary>
        protected const int DefaultResetAdjustTimeout = 3000;
        /// <summary>
        /// Holds the last value passed to SetTemperature so that subclasses can use it.
        /// </summary>
        protected float _TemperatureValue;

        #region IAdjust
        #region PROPERTIES
        public abstract MeasurePointType ValueType { get ; }
        public abstract AdjustCharacteristic Characteristic {get;}
        public abstract IDevice Driver { get; set; }
        #endregion

        #region PUBLIC
        public Int32 Index { get; set; }
        /// <summary>
        /// Starts empty, so any check against "OK" fails until a read or write has returned that
        /// result.
        /// </summary>
        public String Status { get; set; } = "";
        public Int32 FactoryAdjustCount { get; set; }
        public DateTime FactoryAdjustDate { get; set; }
        public Single[] FactoryAdjustRefs { get; set; }
        public Int32 UserAdjustCount { get; set; }
        public DateTime UserAdjustDate { get; set; }
        public Single[] UserAdjustRefs { get; set; }
        public Int32 MaxAcquireCount { get; set; }
        public Int32 AcquiredCount { get; set; }
        public List<AcquiredItem> Acquired { get; set; }
        #endregion

        /// <summary>
        /// The reference arrays and the acquired list start empty rather than null, so callers can
        /// read their lengths before any adjust info has been loaded.
        /// </summary>
        public AdjustBase()
        {
            FactoryAdjustRefs = new Single[0];
            UserAdjustRefs = new Single[0];
            Acquired = new List<AcquiredItem>();        }

        public abstract Task ReadAdjustInfoAsync();

        /// <summary>
        /// The default refuses null adjustment. Devices that support it override this method.
        /// </summary>
        public virtual async Task AdjustNullAsync()
        { 
            throw new System.NotSupportedException("AdjustNullAsync not supported ");
        }

        public abstract Task AcquireAsync(Single referenceValue, Single measuredValue);
        public abstract Task AdjustAsync();
        public abstract Task AdjustAsync(Single referenceValue);
        public abstract Task ResetAdjustAsync();
        /// <summary>
        /// The default refuses calibration modes. Devices that support them override this method.
        /// </summary>
        public virtual async Task SetCalibrationMode(CalibrationMode mode)
        {
            throw new System.NotSupportedException("CalibrationMode not supported ");
        }
        public abstract Task DeleteAcquiredAsync(int index);
        public abstract Task DeleteAcquiredAsync();
        #endregion

        /// <summary>
        /// Every read overload ends here. The driver's result replaces Status and overwrites the
        /// outcome of any earlier step.
        /// </summary>
        protected virtual async Task ReadObject(IReadable readItem, IDeviceTiming timing)
        {
            Status = await Driver.ReadAsync(readItem, timing);
        }

        /// <summary>
        /// Passes a clone of the driver's timing, so the driver's own timing object is not the one
        /// handed to ReadAsync.
        /// </summary>
        protected virtual async Task ReadObject(IReadable readItem)
        {
            await ReadObject(readItem, Driver.Timing.GetClone());
        }

        protected virtual async Task ReadObject(IReadable readItem, int timeout)
        {
            IDeviceTiming timing = GetTiming(timeout);
            await ReadObject(readItem, timing);
        }

        protected virtual async Task ReadObject(IReadable readItem, int timeout, int retry)
        {
            IDeviceTiming timing = GetTiming(timeout, retry);
            await ReadObject(readItem, timing);
        }

        protected virtual async Task WriteObject(IWriteable writeItem)
        {
            Status = await Driver.WriteAsync(writeItem);
        }

        /// <summary>
        /// WriteAsync takes no timing argument, so the temporary timing is installed on
        /// Driver.Timing and the saved one is restored once the write has completed.
        /// </summary>
        protected virtual async Task WriteObject(IWriteable writeItem, int timeout)
        {
            IDeviceTiming currentTiming = Driver.Timing;
            Driver.Timing = GetTiming(timeout);
            await WriteObject(writeItem);
            Driver.Timing = currentTiming;
        }

        protected virtual async Task WriteObject(IWriteable writeItem, int timeout, int retry)
        {
            IDeviceTiming currentTiming = Driver.Timing;
            Driver.Timing = GetTiming(timeout, retry);
            await WriteObject(writeItem);
            Driver.Timing = currentTiming;
        }

        /// <summary>
        /// Clones the driver's timing with a fixed two retries. For example, GetTiming(25000) gives
        /// Retries 2 and ReceiveTimeout1 25000.
        /// </summary>
        protected virtual IDeviceTiming GetTiming(int timeout)
        {
            IDeviceTiming timing = Driver.Timing.GetClone();
            timing.Retries = 2;
            timing.ReceiveTimeout1 = timeout;
            return timing;
        }

        protected virtual IDeviceTiming GetTiming(int timeout, int retry)
        {
            IDeviceTiming timing = Driver.Timing.GetClone();
            timing.Retries = retry;
            timing.ReceiveTimeout1 = timeout;
            return timing;
        }

        public virtual void SetTemperature(float temperature)
        {
            _TemperatureValue = temperature;
        }
    }
}
