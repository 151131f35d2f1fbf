using AltaTix.Interfaces.Interface;

namespace AltaTix.Interfaces.Classes
{
    public class SearchDriverResult
    {
        /// <summary>
        /// result of search driver.
        /// </summary>
        public IDevice? Driver { get; set; }

        /// <summary>
        /// if driver was null it could be because device is not locatable or because device is not supported.
        /// if DriverWasFound false, you have to check device lokatable, else driver isn't supported
        /// </summary>
        public bool DriverWasFound { get; set; }

        public SearchDriverResult(bool driverWasFound)
        {
            Driver = null;
            DriverWasFound = driverWasFound;
        }

        public SearchDriverResult(IDevice driver, bool driverWasFound)
        {
            Driver = driver;
            DriverWasFound = driverWasFound;
        }
    };
}
