namespace AltaTix.Enums
{
    /// <summary>
    /// C3DComandCode is a list of known Modbus-Commands used with the TCDataLogger
    /// </summary>
    public enum ModBusCommand : byte
    {
       
        ReadIdentify = 0x0,//0 read 
        ReadMeasurement = 0x1,//1 read 
        ReadProperties = 0x3,//3  read 
        WriteProperties = 0x4,//4  write 
        ReadLogData = 0x5,//5 read 
        ReadStatus = 0x7,//7 read 
        ReadFactory = 0x9,//9 read  
        WriteFactory = 0xA,//10 write
        ReadMeasureDefinition = 0xB,//11 read
        WriteMeasureDefinition = 0xC,//12  write 
        FirmwareUpdate = 0x12,//18 write 
        ReadEventLog = 0x15,//21 read or write all in one 
        ReadStatusLog = 0x18,//24 read or write all in one 
        ReadAdjustInfo = 0x20,//32 read 
        Acquire = 0x21,//33 write 
        AcquireAdjust = 0x22,//34 write 
        Adjust = 0x23,//35 write 
        DeleteAcquired = 0x24,//36 write 
        ResetAdjust = 0x25,  //37 write
        Gewichten = 0x2F,//47 write
        AcquireFactory = 0x31,//49 Wie "Acquire, wird im Factory-Modus verwendet 
        AcquireAdjustFactory = 0x32,//50 Wie AcquireAdjust im Factory Modus
        AdjustFactory = 0x33, //51 Wie Adjust im Factory Modus 
        DeleteAcquiredFactory = 0x34,//52 wie DeleteAcquired im Factory Modus
        ResetAdjustFactory = 0x35,//53 Wie ResetAdjust im Factory Modus
        AdjustADC = 0x36,//54 Zur Adjustierung von ADC-Kanälen
        DeleteAdjustAdc = 0x37,//55 zum deleten der Adjustierung
        ReadAdjustAdc = 0x38,//56 gibt die Adjustierung des ADC-Kanals aus
        ReadLogConfig = 0x39, //57 read
        WriteLogConfig = 0x3A,//58 write
        /*
        Address 64 (0x40) **
        65 (0x41)  read
        66 (0x42) write
        Adresse* Offset* Grösse (Bytes) Inhalt
        0 0 2 Page Number
        2 2 3 Program and Boot Flash Size
        5 5 2 Page Size
        7 7 1 Number of Fuses
        8 8 3 Parameter
           
        
        * Adresse und Offset sind in Bytes angegeben. Im Modbus Customer Adress Space müssen die
        Adressen durch 2 dividiert werden, daher sind auch im Modbus Customer Adress Space nur
        gerade Adressen erlaubt, Als Adresse müssen Folglich werte als geraden Zahle Angegeben
        werden.
        ** Adresse 64 (0x40) erlaubt eine Uniforme Flashpageauslesung auf allen TCD Typen. Die 2
        Bytes Adressen 66-68 liefern hierbei jedoch keine Informationen!
        */
        ReadFlashPage = 0x40,//64 read 
        ReadEeprom = 0x41,//65 read  
        WriteEeprom = 0x42,//66 write
        ReadRawValues = 0x43,//67 read
        WriteProtection = 0x44, //68, write
        ReadCalibration = 0x45,//69    read
        WriteCalibration = 0x46,//70  write
        ReadEventData = 0x50,//80    read 
         
        Test = 0x60,//96
        SAGCommand = 0x61,//97 	AltaTix Gateway needs custom commands
        Discovery = 0x65, //101
        WriteNetworkConfig = 0x67 //103 [AltaTix Gateway
    }
}
