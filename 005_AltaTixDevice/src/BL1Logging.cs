namespace AltaTix.Device;

using System.Linq;

using AltaTix.Interfaces.Interface;
using AltaTix.Interfaces.Classes;
using AltaTix.Interfaces.Enums;
using IxlaVia.HL1;
using Microsoft.Extensions.Logging;

/// <summary>
/// BL1Logging is a driver specific type for HL-1D based device drivers.
/// </summary>
public class BL1Logging : AzLogging
{
    /// <summary>
    /// Initializes a new instance of the <see cref="BL1Logging"/> class.
    /// </summary>
    /// <param name="driver">
    /// driver param must be type of Device and not null.
    /// </param>
    /// <remarks>The driver will be type checked in the classes that extend this one.</remarks>
    public BL1Logging(IDevice driver) : this(driver, null) { }

    /// <summary>
    /// Initializes a new instance of the <see cref="BL1Logging"/> class.
    /// </summary>
    public BL1Logging() : this(null, null) { }

	protected override int BlockSize { get; set; } = 12;


    /// <summary>
    /// Initializes a new instance of the <see cref="BL1Logging"/> class.
    /// </summary>
    /// <param name="driver">The driver param must be type of Base and not null.</param>
    /// <param name="logger">Optional logger for diagnostics and error tracking.</param>
    /// <remarks>The driver will be type checked in the classes that extend this one.</remarks>
	public BL1Logging(IDevice driver, ILogger<AzLogging> logger) : base(driver, logger)
	{
		Init();
	}

    private void Init()
    {
        Properties = new IxlaViaPropertyAdapter<BL1DeviceProperties>(new BL1DeviceProperties());
    }

    /// <summary>
    /// Parses the stream.
    /// </summary>
    /// <param name="data">The data stream to parse.</param>
    public override void ParseStream(MemoryStream data)
	{
		data.Position = 0;
		var lm_RH = new LoggDataSet { Parameter = MeasurePointType.HumiCorr };
		var lm_TC = new LoggDataSet { Parameter = MeasurePointType.TempCorr };
		var lm_P = new LoggDataSet { Parameter = MeasurePointType.Pressure };

		while (data.Position < data.Length)
		{
			var lm_h = ReadFloat(data, 10);
			var lm_t = ReadFloat(data, 10);
			_ = ReadFloat(data, 10);
			var lm_p = ReadFloat(data, 10);
			var lm_d = ReadDate(data);

			lm_h = Limit(lm_h, 0, 100);
			lm_t = Limit(ConvertFromFahrenheit(lm_t), -32, 72);
			lm_p = Limit(lm_p, 300, 2000);

			lm_TC.Values.Add(new DateValue { Date = lm_d, Value = lm_t });
			lm_RH.Values.Add(new DateValue { Date = lm_d, Value = lm_h });
			lm_P.Values.Add(new DateValue { Date = lm_d, Value = lm_p });
		}

		LoggData.Clear();
		LoggData.Add(lm_RH);
		LoggData.Add(lm_TC);
		LoggData.Add(lm_P);
	}

	/// <summary>
	/// Applies the alarm settings.
	/// Call it after parsing the logging data.
	/// </summary>
	public override void ApplyAlarmSettings()
    {
        var config = (BL1DeviceProperties)Properties.ReadObject;

        var humiData = LoggData.Where(x => x.Parameter == MeasurePointType.HumiCorr).FirstOrDefault();
        if (humiData is not null)
        {
            humiData.AlarmEnable = config.Alarm1Enable;
            humiData.AlarmLow = config.Alarm1Low;
            humiData.AlarmHigh = config.Alarm1Hi;
        }

        var tempData = LoggData.Where(x => x.Parameter == MeasurePointType.TempCorr).FirstOrDefault();
        if (tempData is not null)
        {
            tempData.AlarmEnable = config.Alarm2Enable;
            tempData.AlarmLow = config.Alarm2Low;
            tempData.AlarmHigh = config.Alarm2Hi;
        }

        var airPressData = LoggData.Where(x => x.Parameter == MeasurePointType.Pressure).FirstOrDefault();
        if (airPressData is not null)
        {
            airPressData.AlarmEnable = config.Alarm4Enable;
            airPressData.AlarmLow = config.Alarm4Low;
            airPressData.AlarmHigh = config.Alarm4Hi;
        }
    }
}
