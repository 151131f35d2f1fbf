/*
 * Base for the write command with the fixed bytes 0x2A, 0x01 that carries a DeleteAcquired flag
 * and an adjust date. Subclasses provide the storage, and the constructor sets AdjustDate to the
 * current UTC time.
 */
using System;
using System.ComponentModel;
using AltaTix.Interfaces.Interface;

namespace AltaTix.Devices.ZalroTro.CommandBase;

public abstract class AdjustUserBase : AdjustWriteCommandBase
{
    #region Properties

    /// <summary>
    /// Soll die Benutzerjustage gelöscht werden.
    /// </summary>
    public abstract bool DeleteAcquired { get; set; }
    public abstract DateTime AdjustDate { get; set; }

    #endregion

    [Browsable(false)]
    public override byte[] WriteCommand => new byte[] { 0x2A, 0x01 };

    public AdjustUserBase()
    {
        AdjustDate = DateTime.UtcNow;
    }
}
