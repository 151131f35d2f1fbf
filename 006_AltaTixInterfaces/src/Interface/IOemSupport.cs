/*
 * Gathers branding and feature switches for an OEM build. It covers version suffixes, company and
 * application names, the MudBlazor theme and colors, and which devices are accessible. It also
 * maps device and driver names in both directions and holds flags for logging, help, online
 * firmware update and QR code links. The shared NameMapper instance supplies display names based
 * on serial numbers. The headers are MarkupString values, which Blazor renders as raw HTML instead
 * of encoded text.
 */
using System.Collections.Generic;
using System.Reflection;
using AltaTix.Interfaces.Classes;
using Microsoft.AspNetCore.Components;
using MudBlazor;

namespace AltaTix.Interfaces.Interface
{
    public interface IOemSupport
    {
        string VersionAddendumLong { get; }
        string VersionAddendumShort { get; }
        bool IsOemVersion { get; }
        string CompanyName { get; }
        string ApplicationName { get; }
        MarkupString? ApplicationHeader1 { get; }
        MarkupString? ApplicationHeader2 { get; }
        string ApplicationNameHeaderStyle { get; }
        MudTheme Theme { get; }
        Color ColorHighlightSelectedOption { get; }
        string ColorHighlightSelectedDevice { get; }
        string ColorMainPrimary { get; }
        bool IsDeviceAccessible(string deviceName);
        IReadOnlyList<string> GetOemDeviceList();
        string GetDeviceDriver(string deviceName);
        string GetDeviceName(string driverName);
        string GetUserVisibleDeviceName(string deviceName);
        bool? HasDeviceDisplay(string deviceName);
        bool ShowQrCodeForOnlineLinks { get; }
        NameMapper Mapper { get; }
        string GetResourceAssemblyName { get; }
        Assembly GetResourceAssembly { get; }
        bool LoggingAvailable { get; }
        bool AwSupportAvailable { get; }
        bool HelpPageAvailable { get; }
        bool IsOnlineFirmwareUpdateAllowed { get; }
        /// <summary>
        /// Asked per port number and device name, so the same port number can be disabled for one
        /// device and not for another.
        /// </summary>
        bool IsAnalogOutXSupportDisabled(int portNumber, string deviceName);
    }
}
