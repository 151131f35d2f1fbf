/*
 * Sets the status bar background color; the System.Drawing Color parameter is nullable.
 */
using System.Drawing;

namespace AltaTix.Interfaces.Interface
{
    public interface IStatusBarColorSupport
    {
        void SetColor(Color? backgroundColor);
    }
}
