/*
 * Maps the 256-byte manufacturing block at device address 0 onto typed properties such as device
 * name, production date, serial number and MAC. Each property carries an ERD attribute giving its
 * byte offset from eAdr. ERDSerializer moves values between those properties and the shared _Data
 * buffer: TakeData after a read, PutData before a write. The write side splits the buffer into 8
 * lines of 32 bytes, each matched with one "EWR" from Commands.
 */
using System;
using ZaldaRo.Driver.Attributes;
using wDevicePortable.Model;

namespace ZaldaRo.Driver.A3000.AF4
{
  [System.Xml.Serialization.XmlRoot("DeviceMFG")]
  public class AF4MFG : Model.IWriteObject, Model.IReadObject
  {
    /// <summary>
    /// The gaps between offsets set field widths: the name runs from 0x06 up to 0x12, the 12 bytes
    /// given on DeviceName, and the serial number's 10 bytes from 0x1C end before MAC at 0x28.
    /// </summary>
    private enum eAdr
    {
      MFG_Bits1 = 0x0000,
      MFG_Bits2 = 0x0001,
      MFG_ID = 0x0002,
      MFG_Device = 0x0004,
      MFG_Name = 0x0006,
      MFG_FlowSensorTyp = 0x0012,
      MFG_HWVersion = 0x0014,
      MFG_ProdDate = 0x0016,
      MFG_ProdID = 0x001A,
      MFG_SerialNr = 0x001C,
      MFG_MAC = 0x0028,
      MFG_Reserve1 = 0x002E,
    }
    //=================================================================

    private static readonly int START = (int)eAdr.MFG_Bits1;
    private static readonly int LENGTH = 256;
    private static readonly int LINELENGTH = 32;
		//..............................................

    private byte[] _Data;
    //..............................................

    public AF4MFG()
    {
      _Data = new byte[LENGTH];
    }
    //----------------------------------------------

		[ERDBit((int)eAdr.MFG_Bits1, 0)]
		public bool BluetoothEnable { get; set; }
		//..............................................

		[ERDChar((int)eAdr.MFG_ID)]
    public char IDChar { get; set; }
		//..............................................

		[ERDByte((int)eAdr.MFG_Device)]
    public byte DeviceType { get; set; }
		//..............................................

		[ERDString((int)eAdr.MFG_Name, 12)]
    public string DeviceName { get; set; }
		//..............................................

		[ERDByte((int)eAdr.MFG_FlowSensorTyp)]
    public byte FlowSensorTyp { get; set; }
		//..............................................

		[ERDByte((int)eAdr.MFG_HWVersion)]
    public byte HWVersion { get; set; }
		//..............................................

		[ERDDateTimeUInt32_2007_5S((int)eAdr.MFG_ProdDate)]
    public DateTime ProdDate { get; set; }
		//..............................................

		[ERDByte((int)eAdr.MFG_ProdID)]
    public byte ProdID { get; set; }

    /// <summary>
    /// Has no ERD attribute; it is computed on each get from ProdID and ProdDate through
    /// DeviceBase.FormatRPC.
    /// </summary>
    public string ProdIDString
    {
      get { return DeviceBase.FormatRPC(ProdID, ProdDate); }
    }
		//..............................................

		[ERDSerialString((int)eAdr.MFG_SerialNr, 10)]
    public string SerialNumber { get; set; }
		//..............................................

		[ERDPhysicalAddress((int)eAdr.MFG_MAC)]
    public PhysicalAddress MAC { get; set; }
    //----------------------------------------------

		#region IReadObject Members

		public string ReadCommand
    {
			get { return String.Format("ERD 0;{0:00000};{1:000};", START, LENGTH); }
    }
		//----------------------------------------------

		public void SetData(string data)
    {
			string[] da = data.Split(new char[] { ';' }, StringSplitOptions.RemoveEmptyEntries);
      for(int i=0; i<da.Length; i++)
      {
        // Values past 256 are ignored, and a short reply leaves the remaining bytes as they were
        // before TakeData reads the buffer.
        if (_Data.Length <= i)
          break;
          
        _Data[i] = Byte.Parse( da[i]);
      }
      ERDSerializer.TakeData(this, _Data);
		}
		//----------------------------------------------
		#endregion //IReadObject Members
		//==============================================

		#region IWriteObject Members

		public string[] Commands
    {
			get
			{
        // 256 / 32 gives 8 commands, one per line produced by Data.
        int elen = (int)Math.Ceiling(((double)LENGTH / (double)LINELENGTH));
        string[] el = new string[elen];
        for (int i = 0; i < elen; i++)
        {
          el[i] = ("EWR");
        }
        return el;
			}
		}
		//----------------------------------------------

		public string[] Data
		{
			get
			{
				// The properties are put into the buffer first, so the lines built below carry
				// their current values.
				ERDSerializer.PutData(this, _Data);
				string[] el = new string[(int)Math.Ceiling((double)LENGTH / (double)LINELENGTH)];
				for (int i = 0; i < el.Length; i++)
				{
					// Lines start at 00000, 00032 and so on up to 00224, each followed by 32
					// three-digit byte values.
					string cmd = String.Format("0;{0:00000};", START + (i * LINELENGTH));
					for (int j = 0; j < LINELENGTH; j++)
					{
						int ad = (i * (LINELENGTH)) + j;
						if (ad >= _Data.Length)
							break;

						cmd = String.Format("{0}{1:000};", cmd, _Data[ad]);
					}
					el[i] = cmd;
				}
				return el;
			}
		}
		//----------------------------------------------
		#endregion //IWriteObject Members
	}
}
