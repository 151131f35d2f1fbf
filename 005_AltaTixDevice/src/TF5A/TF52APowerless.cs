/*
 * Describes the powerless TF5A-2L variant. Name and firmware id are forwarded from TF52A_NFC, the
 * version is that class's version plus 100 (16 + 100 = 116), and the constructor fixes the
 * characteristic to HF3ACharacteristic_NFC. Factory and Properties are left unset here.
 */
namespace AltaTix.Device.TF5A
{
    /// <summary>
    /// Powerless variant of TF52A.
    /// </summary>
    // <remarks>
    // TF52APowerless デバイスは、TF5A_2L デバイスの電源なしバージョンです。
    // </remarks>
    public class TF52APowerless : NfcPowerlessDeviceBase
    {
        #region Device Name and Version

        public static string DeviceName => TF52A_NFC.DeviceName;
        public static int Version => TF52A_NFC.Version + 100; // Powerless版は何か変更があったら100が加算される
        public static int FirmwareId => TF52A_NFC.FirmwareId;

        #endregion Device Name and Version
        public override AltaTix.Interfaces.Interface.IDeviceCharacteristic Characteristic { get; }
        public HF3APowerlessFactory Factory { get; set; }
        public TF52APowerlessProperties Properties { get; set; }

        public TF52APowerless()
        {
            Characteristic = new HF3ACharacteristic_NFC();
        }
    }
}
