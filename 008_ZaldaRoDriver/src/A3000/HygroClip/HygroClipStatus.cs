/*
 * Holds the reply to the RDSX status query as nine raw text fields. Each typed read-only property
 * parses its field again on every access.
 */
using System.Xml.Serialization;

namespace ZaldaRo.Driver.A3000.HygroClip
{
   [XmlRoot("DeviceStatusInfo")]
   public class HygroClipStatus : IReadObject
   {
      /// <summary>
      /// Starts as nine empty strings, so an unset numeric field goes to TryParseIntDef with 0 as
      /// the fallback, and an unset text field is empty.
      /// </summary>
      private string[] _Data;

      public HygroClipStatus()
      {
         _Data = new string[9];
         for (int i=0; i < _Data.Length; i++)
         {
            _Data[i] = "";
         }
      }

      public int Battery { get { return StringHelper.TryParseIntDef(_Data[0],0); } }
      public int Quality { get { return StringHelper.TryParseIntDef(_Data[1],0); } }

      public int Aquired { get { return StringHelper.TryParseIntDef(_Data[2],0); } }
      public bool Display { get { return StringHelper.TryParseIntDef(_Data[3],0) != 0; } }
      public bool Logging { get { return StringHelper.TryParseIntDef(_Data[4],0) != 0; } }
      public int PowerupTime { get { return StringHelper.TryParseIntDef(_Data[5],0); } }
      public string Language { get { return _Data[6].Trim(); } }
      public bool WriteProtect { get { return StringHelper.TryParseIntDef(_Data[7],0) != 0; } }
      public string Password { get { return _Data[8].Trim(); }}

      public string ReadCommand { get { return "RDSX"; } }

      public void SetData(string data)
      {
         // Empty fields are dropped, so "80;;3" puts 3 into Quality's slot. Fields past nine are
         // ignored, and missing ones keep their earlier values.
         string[] parts = data.Split(new[]{';'}, System.StringSplitOptions.RemoveEmptyEntries);
         for (int i = 0; i < System.Math.Min(parts.Length, _Data.Length); i++)
         {
            _Data[i] = parts[i];
            // A leading X is stripped from the first field only, so "X85" is stored as "85" for
            // Battery.
            if (i == 0 && _Data[i].StartsWith("X"))
            {
               _Data[i] = _Data[i].Substring(1);
            }
         }
      }
   }
}
