/*
 * Version 2 definition of "HF45". It matches HF45 apart from version 2, firmware id 1003 and the
 * minimum IxlaVia version, and adds no instance members.
 */
using System;
using AltaTix.Interfaces.Interface;

namespace AltaTix.Device
{
    public class HF45_V2 : HC2Base
    {
        public new static string DeviceName
        {
            get { return "HF45"; }
        }
        public new static int Version
        {
            get { return 2; }
        }
        public new static int FirmwareId
        {
            get { return 1003; }
        }
        public new static string PortTypes
        {
            get { return "USB"; }
        }
        public new static string IxlaViaId
        {
            get { return "F45"; }
        }
        public new static int IxlaViaMinVersion
        {
            // 0x0300 is 768 decimal, where HF45 uses 0.
            get { return 0x0300; }
        }
    }
}
