/*
 * Returns the text of the first embedded resource in the given assembly whose name ends with the
 * requested file name, ignoring case, or an empty string when no resource matches or it cannot be
 * opened.
 */
using System;
using System.IO;
using System.Linq;
using System.Reflection;

namespace AltaTix.Resources.API;
public static class EmbeddedResourceHelper
{
    public static string ReadEmbeddedResource(Assembly startupAssembly, string resourceFileName)
    {
        // The match is by suffix in manifest order, so "a.json" also matches "data.json".
        string? resourceName = startupAssembly.GetManifestResourceNames()
            .FirstOrDefault(r => r.EndsWith(resourceFileName, StringComparison.OrdinalIgnoreCase));

        if (resourceName == null)
            return string.Empty;

        using Stream? stream = startupAssembly.GetManifestResourceStream(resourceName);
        if (stream == null)
            return string.Empty;

        using var reader = new StreamReader(stream);
        return reader.ReadToEnd();
    }

}
