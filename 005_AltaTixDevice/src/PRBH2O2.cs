/*
 * "PRBH2O2" device on HC2Base. It takes its version, firmware id and port type from HC2A's static
 * members and sets its own name, IxlaVia id "F129" and hidden list.
 */
using System;
using AltaTix.Device;
using AltaTix.Interfaces.Interface;

namespace AltaTix.Device
{
    public class PRBH2O2 : HC2Base
    {
        public new static string DeviceName
        {
            get { return "PRBH2O2"; }
        }
        public new static int Version
        {
            // Delegating to HC2A means any change to HC2A's statics carries over here.
            // IxlaViaMinVersion is not redeclared, so lookups through PRBH2O2 resolve to
            // HC2Base's.
            get { return HC2A.Version; }
        }
        public new static int FirmwareId
        {
            get { return HC2A.FirmwareId; }
        }
        public new static string PortTypes
        {
            get { return HC2A.PortTypes; }
        }
        public new static string IxlaViaId
        {
            get { return "F129"; }
        }
        /// <summary>
        /// Same names as HC2_V2's list, each followed by a comma.
        /// </summary>
        public override string HiddenProperties { get; } = "Display,Relais,EnableHumiLimit,UserProtocol,Endstufe,";
    }
}
