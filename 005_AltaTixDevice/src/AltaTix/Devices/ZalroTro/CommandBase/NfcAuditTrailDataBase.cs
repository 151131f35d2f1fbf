/*
 * Member-less read-only base that groups audit trail commands under the label "Audit trail data".
 */
using AltaTix.Device;
using wDevicePortable.Attributes;

namespace AltaTix.Devices.ZalroTro.CommandBase;

[ClassNiceName("Audit trail data")]
public abstract class NfcAuditTrailDataBase : ReadOnlyPropertyBase
{
}
