namespace AltaTix.Device.Protocol;

/// <summary>
/// Protocol of the HL1 family (BL-1D): the ASCII frame of <see cref="AsciiProtocol"/>.
/// </summary>
public class HL1Protocol : AsciiProtocol
{
}
