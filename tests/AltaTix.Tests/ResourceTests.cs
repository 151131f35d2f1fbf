/*
 * Checks the application's resources in three ways: directly through the generated resource
 * classes, through HsStringLocalizer, and through the embedded-resource helper. Culture-dependent
 * steps set App.Culture or CurrentUICulture and restore them in finally blocks, so later tests on
 * the same thread see the old culture. The last test checks the text-direction extensions on
 * CultureInfo for a few cultures.
 */
using System.Globalization;
using System.Text.Json;
using AltaTix.Resources;
using AltaTix.Resources.API;
using AltaTix.Resources.API.Model;
using Microsoft.Extensions.Localization;
using Microsoft.Extensions.Logging;
using Microsoft.Extensions.Options;

namespace AltaTix.Tests;

/// <summary>Test resources with a key holding "$" (TestResources.resx, TestResources.de.resx).</summary>
public class TestResources
{
}

public class ResourceTests
{
    /// <summary>
    /// Builds the localizer over the standard resource-manager factory, with default options and a
    /// logger factory that has no providers.
    /// </summary>
    private static HsStringLocalizer<T> Localizer<T>() => new(new ResourceManagerStringLocalizerFactory(
        Options.Create(new LocalizationOptions()), LoggerFactory.Create(_ => { })));

    [Fact]
    public void ResourceClasses_ReturnTheirTextAndFallBackFromOtherCultures()
    {
        Assert.Equal(("About", "hPa", "Alarm action counter"), (App.About_About,
            Resources.Devices.ResourceManager.GetString("eeAmbiPressUnitUnit_HPA"), Resources.Devices.ResourceManager.GetString("CategoryAlarm ActionCounter")));
        // French has no own text for this key, so the lookup falls back to the English value.
        App.Culture = new CultureInfo("fr-FR");
        try
        {
            Assert.Equal("About", App.About_About);
        }
        finally
        {
            // Setting null returns the resource class to the current UI culture.
            App.Culture = null;
        }
    }

    [Fact]
    public void HsStringLocalizer_ServesKeysExpandsDollarKeysPerLanguage()
    {
        var app = Localizer<App>();
        Assert.Equal("About", app["About.About"].Value);
        // An argument to a text that has no placeholder leaves the text unchanged.
        Assert.Equal("About", app["About.About", 1].Value);
        // The count covers all strings with parent cultures included.
        Assert.Equal(323, app.GetAllStrings(true).Count());
        Assert.Throws<ArgumentNullException>(() => app[null!]);

        var original = CultureInfo.CurrentUICulture;
        try
        {
            CultureInfo.CurrentUICulture = new CultureInfo("en-US");
            var test = Localizer<TestResources>();
            // Point0 keeps its "{0}" placeholder, while Point3 and Point9 come back with their
            // number filled in.
            Assert.Equal(("Point {0}", "Point 3", "Point 9"), (test["Point0"].Value, test["Point3"].Value, test["Point9"].Value));
            Assert.Equal(12, test.GetAllStrings(true).Count());
            CultureInfo.CurrentUICulture = new CultureInfo("de-DE");
            Assert.Equal("Punkt 3", test["Point3"].Value);
        }
        finally
        {
            // CurrentUICulture is thread-wide, so it is restored even when an assertion fails.
            CultureInfo.CurrentUICulture = original;
        }
    }

    [Fact]
    public void EmbeddedResource_FoundByTheEndOfItsName()
    {
        var json = EmbeddedResourceHelper.ReadEmbeddedResource(typeof(ResourceTests).Assembly, "licenses.json");
        var licenses = JsonSerializer.Deserialize<LicenseInfo[]>(json)!;

        Assert.Equal(["MudBlazor", "System.IO.Ports"], licenses.Select(l => l.PackageName));
        // A name that matches no embedded resource gives an empty string rather than an exception.
        Assert.Equal("", EmbeddedResourceHelper.ReadEmbeddedResource(typeof(ResourceTests).Assembly, "missing.json"));
    }

    [Fact]
    public void TextDirection_OfCultures()
    {
        Assert.All(new[] { "zh-CN", "ja-JP", "ko-KR" }, c => Assert.True(new CultureInfo(c).TextIsRenderedTopToBottom()));
        Assert.All(new[] { "ar-SA", "he-IL" }, c => Assert.True(new CultureInfo(c).TextIsRenderedRightToLeft()));
        var en = new CultureInfo("en-GB");
        Assert.True(en.TextIsRenderedLeftToRight());
        // en-GB is left-to-right only; neither of the other two directions is reported for it.
        Assert.False(en.TextIsRenderedTopToBottom() || en.TextIsRenderedRightToLeft());
    }
}
