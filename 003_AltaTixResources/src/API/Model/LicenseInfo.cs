namespace AltaTix.Resources.API.Model;
public class LicenseInfo
{
    public int Id { get; set; }
    /// <summary>
    /// No property has an initializer, so each string and the Authors array stay null until
    /// assigned.
    /// </summary>
    public string PackageName { get; set; }
    public string PackageVersion { get; set; }
    public string PackageUrl { get; set; }
    public string Copyright { get; set; }
    public string[] Authors { get; set; }
    public string Description { get; set; }
    public string LicenseUrl { get; set; }
    public string LicenseType { get; set; }
}
