/*
 * Holds string settings for the forum, manual, support contacts, QR code host and device info
 * source and cache key. Every property starts as an empty string rather than null.
 */
namespace AltaTix.Interfaces.Classes
{
    public class AppSettings
    {
        public string ForumUrl { get; set; } = string.Empty;

        public string ManualStandardUrl { get; set; } = string.Empty;

        public string SupportUrl { get; set; } = string.Empty;

        public string SupportEmail { get; set; } = string.Empty;

        public string SupportPhone { get; set; } = string.Empty;

        public string QrCodeUriHost { get; set; } = string.Empty;

        public string DeviceInfoUrl { get; set; } = string.Empty;

        public string DeviceInfoCacheKey { get; set; } = string.Empty;
    }
}
