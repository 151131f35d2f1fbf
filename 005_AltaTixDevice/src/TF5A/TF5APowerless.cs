/*
 * Describes the powerless TF5A variant, built the same way as TF52APowerless but keyed to TF5A_NFC
 * and paired with TF5APowerlessProperties. Name and firmware id are forwarded, and the version is
 * TF5A_NFC.Version plus 100. The constructor fixes the characteristic to HF3ACharacteristic_NFC.
 */
namespace AltaTix.Device.TF5A
{
    /// <summary>
    /// Powerless variant of TF5A.
    /// </summary>
    // <remarks>
    // TF5APowerless デバイスは、TF5A デバイスの電源なしバージョンです。
    // </remarks>
    public class TF5APowerless : NfcPowerlessDeviceBase
    {
        #region Device Name and Version

        public static string DeviceName => TF5A_NFC.DeviceName;
        public static int Version => TF5A_NFC.Version + 100; // Powerless版は何か変更があったら100が加算される
        public static int FirmwareId => TF5A_NFC.FirmwareId;

        #endregion Device Name and Version
        public override AltaTix.Interfaces.Interface.IDeviceCharacteristic Characteristic { get; }
        public HF3APowerlessFactory Factory { get; set; }
        public TF5APowerlessProperties Properties { get; set; }

        public TF5APowerless()
        {
            Characteristic = new HF3ACharacteristic_NFC();
        }
    }
}
