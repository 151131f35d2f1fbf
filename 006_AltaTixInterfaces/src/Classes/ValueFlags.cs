namespace AltaTix.Interfaces.Classes
{
    /// <summary>
    /// State of a measured value, stored in <see cref="MeasureValue.Flag"/>.
    /// </summary>
    public enum ValueFlags : byte
    {
        ok = 0,
    }
}
