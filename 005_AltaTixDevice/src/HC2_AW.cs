/*
 * Defines the "HC2-AW" device on HC2Base with three parts. Its static identity values are version
 * 1, firmware id 1002 and IxlaVia id "F6". It also supplies its own list of property names to hide
 * and builds its own two-item adjustment set in InitAdjust.
 */
using System;
using System.Collections.Generic;
using AltaTix.Interfaces.Interface;

namespace AltaTix.Device
{
    public class HC2_AW : HC2Base
    {
        public new static string DeviceName
        {
            get { return "HC2-AW"; }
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
            get { return "F6"; }
        }
        public new static int IxlaViaMinVersion
        {
            get { return 0; }
        }

        /// <summary>
        /// Comma-separated property names, each followed by a comma including the last. It
        /// overrides whatever list HC2Base supplies.
        /// </summary>
        public override string HiddenProperties { get; } =
            "Display,Relais,UserProtocol,HumiUnit,Output,";

        /// <summary>
        /// Replaces Adjust with a fresh list of two entries, an Hc2AwAdjust first and then an
        /// Hc2TempAdjust. Any entries present before the call are discarded.
        /// </summary>
        public override void  InitAdjust()
        {
            Adjust = new List<IAdjust>()
            {
                new Hc2AwAdjust()
                {
                    // Each adjuster receives this instance as its Driver, so it holds a reference
                    // to the device object that created it.
                    Driver = this
                },
                new Hc2TempAdjust()
                {
                    Driver = this
                }
            };
        }
    }
}
