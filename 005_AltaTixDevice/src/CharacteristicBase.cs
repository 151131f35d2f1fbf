/*
 * Gives every device capability a default of off, so a derived characteristic overrides only the
 * ones its device has.
 */
using AltaTix.Interfaces.Interface;

namespace AltaTix.Device
{
    /// <summary>
    /// Characteristic of a device type: everything off until a driver's characteristic says otherwise.
    /// </summary>
    public abstract class CharacteristicBase : IDeviceCharacteristic
    {
        public virtual bool MeasureValues => false;
        public virtual bool Properties => false;
        public virtual bool WriteProtection => false;
        public virtual bool Rs485Address => false;
        /// <summary>
        /// Relais is a count rather than a flag; its default of 0 means none.
        /// </summary>
        public virtual int Relais => 0;
        public virtual bool SwitchLock => false;
        public virtual bool SwitchLockNumeric => false;
        public virtual bool MaintenanceMode => false;
        /// <summary>
        /// A device type turns a capability on by overriding its getter, for example Logging =&gt;
        /// true; none of these has a setter, so a capability cannot be switched at run time.
        /// </summary>
        public virtual bool Logging => false;
        public virtual bool FirmwareUpdate => false;
        public virtual bool AuditTrail => false;
        public virtual bool Adjust => false;
        public virtual bool Calibrate => false;
        public virtual bool HasLimitedReferenceValues => false;
        public virtual bool ChangeableProbes => false;
        public virtual bool HasFactoryData => false;
    }
}
