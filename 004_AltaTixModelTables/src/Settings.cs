/*
 * Holds one row of settings stored as a single text value.
 */
namespace AltaTix.Model.Tables
{
    public class Settings : IDbIdentity
    {
        public int ID { get; set; }

        public string SettingsData { get; set; } = "";
    }
}
