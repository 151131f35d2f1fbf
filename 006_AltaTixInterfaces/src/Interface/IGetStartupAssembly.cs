/*
 * Exposes the startup Assembly so reflection-based code can inspect it.
 */
using System.Reflection;

namespace AltaTix.Interfaces.Interface
{
    public interface IGetStartupAssembly
    {
        Assembly Assembly { get; }
    }
}
