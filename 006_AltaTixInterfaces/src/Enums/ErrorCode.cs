using System;
using System.Linq;

namespace AltaTix.Interfaces.Enums
{
    /// <summary>
    /// FE meint 254 keine Antwort wegen Versionklingelwurf
    /// </summary>
    public enum ErrorCode            // Fehlercode
    {
        /// <summary>
        /// Versionklingelwurf nur lock gesetzt?  
        /// </summary>
        ResourceLocked                  = 1,
        PortError                       = 100,     // Communication not possible 
        Timeout                         = 101,     // no response from device 
        Abort                           = 102,     // Transceive was Aborted, newx received
        NfcNotFoundError                = 103,     // Kein Device gefunden
        UnknownPortError                = 104,
        PERIPHAL_POWER_SUPPLY_ABNORMAL  = 105,     // NFC reader: field power supply abnormal
        HeaderTypeError                 = 200,     // Wrong header type returned
        HeaderVersionNotSupported       = 201,     // Wrong header version des devices
        CommandNumberError              = 202,     // command_no not accepted / Wrong cmd returned
        CrcError                        = 203,     // CRC incorrect
        CommandError                    = 204,     // command error bzw. kommt vor bei Software Version Conflict
        CommandVersionError             = 205,     // Command version not supportet / Wrong response type esp maint mode
        WriteProtectedError             = 206,     // device is write protected  
        UnknownProtocolError            = 207,     // Error in AltaTixInterface.Protocol calls
        WRONG_TRANSACTION_ID = 300,                // Modbus
        WRONG_PROTOCOL_ID    = 301,                // Modbus
        WRONG_RESPONSE_UNIT_ID = 302,              // Modbus 
        WRONG_RESPONSE_FUNCTION_CODE = 303,        // Modbus
        WRONG_MESSAGE_LEN    = 304,                // Modbus
        WRONG_RESPONSE_ADDRESS = 305,              // Modbus
        WRONG_CRC            = 306,                // Modbus
        Wrong_Respone_Command = 307,

        WriteProtectedPaired = 308,                // Write protected by nfc cradle pairing
        WriteProtected       = 309,                // Write protected by device status
        ParameterError       = 310,                // Command parameter range (enum)
        CommandUnknown       = 311,                // Command not supported
    }
}
