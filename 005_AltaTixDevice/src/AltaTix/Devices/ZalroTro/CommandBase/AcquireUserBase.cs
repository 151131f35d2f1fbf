/*
 * Base for the write command with the fixed bytes 0x29, 0x01 that carries an acquire date and a
 * reference value. Subclasses supply the storage, and construction stamps the date with the
 * current UTC time.
 */
using System.ComponentModel;
using AltaTix.Interfaces.Interface;

namespace AltaTix.Devices.ZalroTro.CommandBase;

public abstract class AcquireUserBase : AdjustWriteCommandBase
{
    #region Properties

    public abstract DateTime AcquireDate { get; set; }
    public abstract float RefValue { get; set; }

    #endregion
    [Browsable(false)]
    public override byte[] WriteCommand => new byte[] { 0x29, 0x01 };

    protected AcquireUserBase()
    {
        AcquireDate = DateTime.UtcNow;
    }
}
