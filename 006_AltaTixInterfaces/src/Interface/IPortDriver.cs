using AltaTix.Interfaces.Enums;  

namespace AltaTix.Interfaces.Interface
{
    /// <summary>
    /// ##################
    /// communication port operations
    /// Port always needs transmit and receive driver=
    /// PortDriver may contain Json configuration settings
    /// </summary>
    public interface IPortDriver
    {
        // port name no type just a display name (use Description "PortTyp: Settings")
        // NFC: NFC ID: NDEF Settings: COM Port
        // Wifi: WLAN SSID:: LAN IP: port number
        // TCP: LAN IP: port number
        // USB: deviceID: COM4(Standard name), name from Device descripton class CLASS::GUID::Safety::Medical::DeviceStatus::Properties
        // RS485: same as USB
        // RF868: RF chip ID: COM7 
        // E.g. Datexel8017
        //<USB-subordinator><EDU-VID+PID>*DatExelLogg.I4V@hwid_0d39
        string PortName { get; }            // Port name
        string Address { get; set; }        // Device address (MAC address or subnet[9], device address[12], terminator device address[15]
        // timing config set by esurement
        int ReceiveTimeout1 { get; set; }        // Receive Timeout (ms)
        int ReceiveTimeout2 { get; set; }        // Receive Timeout before command switch (ms)
        int TimeoutOffset { get; set; }          // timeout offset optional for example for update

        byte ReceiveTrigger { get; set; }   // Receive Trigger even if wrong cpu address
        byte ReceiveTerminator { get; set; }    // Receive Termiator whe ets returned

        string Settings { get; set; }
        bool IsOpen { get; }

        /// <summary>
        /// 
        /// </summary>
        /// <param name="data"></param>    
        /// <exception cref="System.ComponentModel.Win32Exception">
        ///  For some odd device error conditions, the Write method can throw a Win32Exception, with the message "The operation completed successfully," if the SerialPort.WriteTimeout property is set to a value other than positive infinity. For more information and a possible workaround, see the remarks.
        /// </exception>
        /// <exception cref="TimeoutException">The write operation did not finish before the time-out period elapsed-or-
        /// The device is not set up to transmit data.</exception>
        void Write(MemoryStream data);
        Task WriteAsync(MemoryStream data);
        MemoryStream Read();
        /// <summary>
        /// Read until Timeouttimer has reseted.
        /// </summary>
        /// <returns></returns>
        Task<MemoryStream> ReadAsync();

        MemoryStream Read(int count);
        Task<MemoryStream> ReadAsync(int count);
        void Close(int delay);

        /// <summary>
        /// NFC Powerase change on NFC port to powered / powerless after initial
        /// but powerless for NHC2 causes error.
        /// </summary>
        /// <param name="config"></param>
        void SetConfig(string config);
    }
}
