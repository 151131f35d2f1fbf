namespace AltaTix.Interfaces.Interface
{
    //
    // Zusammenfassung:
    //     Contains identification information independently of one time, e.g. for a datalogger
    public interface IDeviceIdentify
    {
        string Address { get; set; }

        string Description { get; set; }

        /// <summary>
        /// device firmware id (unique per device type)e.g. hc2 hf5a, used to destinguish multiple drivers for same id
        /// </summary>
        int FirmwareId { get; set; }

        /// <summary>
        /// Versionnummer der Firmware (V3.03 0x303 move to FirmwareVersionString)
        /// </summary>
        int FirmwareVersion { get; set; }

        string FirmwareVersionString { get; }

        int ID { get; set; }

        string Name { get; set; }

        int Serial { get; set; }

        string Status { get; set; }
        /// Versionsnummer der Hardware ASCII (vorher TargetDeviceType, jetzt performance ???)
        int Version { get; set; }

        bool RmsOnline { get; set; }

        /// <summary>
        /// Exists because I could not merge the functions.
        /// </summary>
        bool Selected { get; set; }

        bool WriteProtected { get; set; }

        string PortTypes { get; set; }

        /// <summary>
        /// Normal means RS485 addressing using : '&lt;ADDRESS&gt;,&lt;DEVICE&gt;,&lt;WEBSETTINGS&gt;'
        /// 
        /// For Options such as AD-Converter use : '&lt;ADDRESS&gt;,&lt;DEVICE&gt;,&lt;WEBSETTINGS&gt;;&lt;OPTIONS&gt;'
        /// 
        /// 
        /// &lt;ADDRESS&gt; An address ( 1 - 254 or 255 ) for unique identification. Larger value implicate predefined addresses.
        /// &lt;DEVICE&gt; Is the devices serial-number or name
        /// &lt;WEBSETTINGS&gt; Is the settings from the website
        /// </summary>
        /// <returns></returns>
        string Serialize();

        string ToString();

        void ApplyData(IDeviceModel deviceModel);

    }
}
