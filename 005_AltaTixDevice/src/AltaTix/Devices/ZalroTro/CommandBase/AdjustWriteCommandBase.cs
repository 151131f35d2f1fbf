/*
 * Common base for the adjustment write commands. Each subclass names its measure point type, and
 * the settable ReceiveTimeout, hidden from the property grid, is returned as the write timeout
 * offset.
 */
using System.ComponentModel;
using AltaTix.Interfaces.Enums;
using AltaTix.Interfaces.Interface;

namespace AltaTix.Devices.ZalroTro.CommandBase;

public abstract class AdjustWriteCommandBase : AltaTix.Device.WriteOnlyPropertyBase
{
    protected byte _UnusedIndex;
    protected byte _UnusedGetAdjustInfo;
    #region Properties

    public abstract MeasurePointType ValueType { get; }
    #endregion

    /// <summary>
    /// Antwortzeit, typischerweise einige 100ms.
    /// </summary>
    [Browsable(false)]
    public int ReceiveTimeout { get; set; }
    public override int GetTimeoutOffset() => ReceiveTimeout;
}
