/*
 * Builds a comma-terminated list of the categories to hide for the features the device reports as
 * missing.
 */
using AltaTix.Device;
using wDevicePortable.Attributes;

namespace AltaTix.Devices.ZalroTro.CommandBase;

public abstract partial class NfcPropertyBase : PropertyBase
{
    #region Methods

    public override void SetHiddenCategories()
    {
        HiddenCategories = GenerateHiddenCategories();
    }

    protected virtual string GenerateHiddenCategories()
    {
        // With no display and no RS485 the result is "Display,RS485 Settings,"; with both present
        // it is an empty string.
        var hideDisplay = DisplayAvailable ? "" : "Display,";
        var hideRS485 = RS485Available ? "" : "RS485 Settings,";
        return hideDisplay + hideRS485;
    }

    #endregion
}
