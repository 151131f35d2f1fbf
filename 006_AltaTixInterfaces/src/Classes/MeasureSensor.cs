namespace AltaTix.Interfaces.Classes
{
    public class MeasureSensor
    {
        public string SensorName { get; set; } = "";
        // Indicate, that Sensor can not stand alone, but depends on other sensors (e.g. CO2 on Gas1 measurement)
        public bool CanBeLocalized { get; set; } = false;
        // Device serial of sensor. (0 if not available)
        public int Serial { get; set; } = 0;
        /// <summary>
        /// internal usage only (never send by server or client)
        /// if sensor is a probe connected to a device, it is the device id
        /// always null for a build-in sensor
        /// </summary>
        public int? ProbeDeviceId { get; set; } = null;

        public override string ToString()
        {
            if (Serial != 0)
            {
                return $"{SensorName} ({Serial})";
            }

            return SensorName;
        }
    }
}
