/*
 * Derived commands get a fixed two-byte write command and a reset date set to the current UTC
 * time.
 */
using System;
using AltaTix.Interfaces.Interface;

namespace AltaTix.Devices.ZalroTro.CommandBase;

public abstract class ResetAdjustUserBase : AdjustWriteCommandBase
{
    #region Properties

    public abstract DateTime ResetDate { get; set; }

    #endregion

    /// <summary>
    /// A new array is built on each read.
    /// </summary>
    public override byte[] WriteCommand => new byte[] { 0x2C, 0x01 };

    public ResetAdjustUserBase()
    {
        // Calls the derived setter before the derived constructor runs.
        ResetDate = DateTime.UtcNow;
    }
}
