/*
 * Wraps the localizer that the factory creates for TResourceSource and adds generated entries: for
 * each resource whose name contains '$', it adds ten variants with the '$' replaced by the digits
 * 0 to 9. The generated set is rebuilt lazily whenever the current UI culture's two-letter
 * language changes. Each public member holds the semaphore, triggers that rebuild, and then
 * answers, preferring a generated entry over the wrapped localizer.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Threading;
using Microsoft.Extensions.Localization;

namespace AltaTix.Resources;
public class HsStringLocalizer<TResourceSource> : IStringLocalizer<TResourceSource>
{
    /// <summary>
    /// This is a one-slot lock that is not reentrant, so ExpandResourceIfRequired must only run
    /// while it is held and must not call back into these members.
    /// </summary>
    private readonly SemaphoreSlim _Semaphore = new SemaphoreSlim(1, 1);
    private readonly IStringLocalizer _Localizer;
    private readonly Dictionary<string, LocalizedString> _AdditionalEntries = [];

    /// <summary>
    /// This starts empty, so the first lookup always builds the generated entries.
    /// </summary>
    private string _ActiveLanguage = string.Empty;

    public HsStringLocalizer(IStringLocalizerFactory factory)
    {
        if (factory is null)
        {
            throw new ArgumentNullException(nameof(factory));
        }
        _Localizer = factory.Create(typeof(TResourceSource));
    }

    public virtual LocalizedString this[string name]
    {
        get
        {
            try
            {
                _Semaphore.Wait();

                if (name is null)
                {
                    throw new ArgumentNullException(nameof(name));
                }

                ExpandResourceIfRequired();
                return _AdditionalEntries.TryGetValue(name, out LocalizedString? entry) ? entry : _Localizer[name];
            }
            finally
            {
                _Semaphore.Release();
            }
        }
    }

    public virtual LocalizedString this[string name, params object[] arguments]
    {
        get
        {
            try
            {
                _Semaphore.Wait();

                if (name is null)
                {
                    throw new ArgumentNullException(nameof(name));
                }

                ExpandResourceIfRequired();

                // A generated entry is returned as stored, and the arguments go only to the
                // wrapped localizer.
                return _AdditionalEntries.TryGetValue(name, out LocalizedString? entry) ? entry : _Localizer[name, arguments];
            }
            finally
            {
                _Semaphore.Release();
            }
        }
    }

    public IEnumerable<LocalizedString> GetAllStrings(bool includeParentCultures)
    {
        try
        {
            _Semaphore.Wait();
            ExpandResourceIfRequired();
            List<LocalizedString> result = [.. _Localizer.GetAllStrings(includeParentCultures)];
            result.AddRange(_AdditionalEntries.Select(localizedString => localizedString.Value));
            return result;
        }
        finally
        {
            _Semaphore.Release();
        }
    }

    private void ExpandResourceIfRequired()
    {
        if (_ActiveLanguage == CultureInfo.CurrentUICulture.TwoLetterISOLanguageName)
        {
            //Already expanded resource
            return;
        }

        _AdditionalEntries.Clear();

        // Parent cultures are included, so templates defined only in a neutral or default resource
        // are expanded too.
        List<LocalizedString> localizedStrings = [.. _Localizer.GetAllStrings(true).Where(x => x.Name.Contains('$'))];
        if (localizedStrings.Any())
        {
            foreach (LocalizedString localizedString in localizedStrings)
            {
                for (int counter = 0; counter <= 9; counter++)
                {
                    // Every '$' in the name is replaced. For example, "Days$" with the value "{0}
                    // days" yields "Days0" with "{0} days" left unformatted, and "Days3" with "3
                    // days".
                    string key = localizedString.Name.Replace("$", $"{counter}");
                    string value = counter == 0 ? localizedString.ToString() : string.Format(localizedString.ToString(), $"{counter}");
                    LocalizedString replacedLocalizedString = new LocalizedString(key, value);
                    // Add throws if two templates produce the same key, for example "$1" and "1$"
                    // both giving "11".
                    _AdditionalEntries.Add(key, replacedLocalizedString);
                }
            }
        }

        // This is set only after the rebuild finishes, so if the rebuild throws, the next call
        // clears the entries and tries again.
        _ActiveLanguage = CultureInfo.CurrentUICulture.TwoLetterISOLanguageName;
    }
}
