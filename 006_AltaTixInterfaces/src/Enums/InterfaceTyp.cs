namespace AltaTix.Interfaces.Enums
{
    /// <summary>
    /// Interface selection to Port e.g. COM / USB or Wlan
    /// </summary>
    [Flags]
    public enum InterfaceTyp : uint
    {
        None = 0,           
        NFC = (1 << 0),         
        USB = (1 << 1),         
        TCP = (1 << 2),         
        WiFi = (1 << 3),        
        Rf868 = (1 << 4),       
        Rf915 = (1 << 5),
        RS232 = (1 << 6),       
        NfcPowerless = (1 << 7), 
        RAW_HID = (1 << 8),     // USB HID device without a serial adapter
        RS485 = (1 << 9),       // Modbus bus of the RMS probes
        RMS = (1u << 31),
    }
}
