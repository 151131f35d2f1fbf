namespace AltaTix.Interfaces.Interface
{
    public interface IWriteable
    {
        byte[] WriteCommand { get; }
        void Serialize(MemoryStream data);

        int WritePartsCount { get; }
        void SetWritePart(int index);
        /// <summary>
        /// Device needs additional time for new cpu storage zone.
        ///  In case of clipaig, returns a save file size, so need several adjust calculations  
        /// </summary>
        /// <returns></returns>
        int GetTimeoutOffset();

        object WriteObject { get; }

        DateTime LastWrite { get; set; }
    }

}
