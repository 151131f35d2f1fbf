/*
 * Empty subclass that gives TF52A_NFC its own TF5AProperties type.
 */
namespace AltaTix.Device.TF5A;

public class TF52AProperties : TF5AProperties
{
    #region Public Constructors

    public TF52AProperties() : base()
    {
    }

    #endregion Public Constructors
}
