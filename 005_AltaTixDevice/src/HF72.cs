/*
 * "HF72" on HC2Base whose constructor only swaps the timing for IxlaViaTiming2L: version 1,
 * firmware id 1002, IxlaVia id "F72". Unlike HF32 and HF42, no two-wire characteristic is
 * installed.
 */
using System;
using AltaTix.Interfaces.Interface;

namespace AltaTix.Device
{
    public class HF72 : HC2Base
    {
        public new static string DeviceName
        {
            get { return "HF72"; }
        }
        public new static int Version
        {
            get { return 1; }
        }
        public new static int FirmwareId
        {
            get { return 1002; }
        }
        public new static string PortTypes
        {
            get { return "USB"; }
        }
        public new static string IxlaViaId
        {
            get { return "F72"; }
        }
        public new static int IxlaViaMinVersion
        {
            get { return 0; }
        }

        public HF72()
        {
            // Assigned after the base constructor, replacing any timing set there; the
            // characteristic stays HC2Base's.
            Timing = new IxlaViaTiming2L();
        }
    }
}
