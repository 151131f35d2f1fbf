/*
 * Base for the write command with the fixed bytes 0x2B, 0x01, whose subclasses carry a DeleteIndex
 * byte.
 */
using AltaTix.Interfaces.Interface;

namespace AltaTix.Devices.ZalroTro.CommandBase;

public abstract class DeleteAcquiredUserBase : AdjustWriteCommandBase
{
    #region Properties
    public abstract byte DeleteIndex { get; set; }
    #endregion

    public override byte[] WriteCommand => new byte[] { 0x2B, 0x01 };
}
