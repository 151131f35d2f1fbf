/*
 * Checks NameMapper's display names: a serial added with Add gives its name, an unknown serial
 * gives "DEV-NOT-FOUND", and serial 0 gives the fallback name passed in.
 */
using AltaTix.Interfaces.Classes;

namespace AltaTix.Tests;

public class NameMapperTests
{
    [Fact]
    public void DisplayName_MappedUnmappedAndFallback()
    {
        var mapper = new NameMapper();
        mapper.Add(123, "OEM-1");

        Assert.Equal("OEM-1", mapper.GetDisplayName(123, "HC2A"));
        Assert.Equal("DEV-NOT-FOUND", mapper.GetDisplayName(456, "HC2A"));
        Assert.Equal("HC2A", mapper.GetDisplayName(0, "HC2A"));
    }

    [Fact]
    public void DisplayNameFromEmbeddedSerial_MapsTheSerialInBrackets()
    {
        var mapper = new NameMapper();
        mapper.Add(123, "OEM-1");

        // The serial is read from the brackets in the given name. The bool decides whether the
        // bracketed serial follows the mapped name, and a name without brackets comes back
        // unchanged.
        Assert.Equal("OEM-1 (123)", mapper.GetDisplayNameFromEmbeddedSerial("HC2A (123)", true));
        Assert.Equal("OEM-1", mapper.GetDisplayNameFromEmbeddedSerial("HC2A (123)", false));
        Assert.Equal("DEV-NOT-FOUND (456)", mapper.GetDisplayNameFromEmbeddedSerial("HC2A (456)", true));
        Assert.Equal("HC2A", mapper.GetDisplayNameFromEmbeddedSerial("HC2A", true));
    }
}
