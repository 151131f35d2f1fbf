/*
 * NFC timing with a 3200 monitoring timeout, which also raises ResourceTimeout to 4200 through the
 * NfcTiming constructor.
 */
namespace AltaTix.Device
{
    public class NfcTiming2L : NfcTiming
    {
        public override int ShortReceiveTimeout { get; set; } = 3200;
    }
}
