/*
 * Gives screen density, width, height and the orientation flags.
 */
namespace AltaTix.Interfaces.Interface
{
    public interface IDisplayService
    {
        double Density { get; }
        double DisplayWidth { get; }
        double DisplayHeight { get; }

        bool IsPortrait { get;}
        bool IsLandscape { get;}
    }
}
