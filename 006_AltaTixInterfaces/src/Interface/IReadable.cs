namespace AltaTix.Interfaces.Interface
{
    public interface IReadWriteable: IReadable, IWriteable
    {
        /// <summary>
        /// See IDeviceProperties
        /// </summary>
        [System.ComponentModel.Browsable(false)]
        string HiddenCategories { get; set; }
    }

    /// <summary>
    /// Altatix order commands resquest and response pairs e.g.
    /// ReadProperties, WriteProperties, ReadMeausre, WriteSettings
    /// in HprBase have several commands in order to allow unique target types for each structure
    /// default, but not used in v1.3, HprBase owns only one read command.
    /// </summary>
    public interface IReadable
    {
        byte[] ReadCommand { get; } 
        void DeSerialize(MemoryStream data);

        void SerializeReadParameter(MemoryStream data);

        /// <summary>
        /// Object read from device.
        /// e.g. Clipaig.properites in device.Read(properties)
        /// object can contain multiple properties or other object could contain another read command
        /// </summary>
        object ReadObject { get; }

        DateTime LastRead { get; set; }

        void SetReadPart(int index);

        int ReadPartsCount { get; }
    }


}
