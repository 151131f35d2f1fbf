/*
 * Version 2 definition of "HC2-AW" with the same hidden property list and the same adjustment set
 * as HC2_AW. Only the static version (2), firmware id (1003) and minimum IxlaVia version differ.
 */
using System;
using System.Collections.Generic;
using AltaTix.Interfaces.Interface;

namespace AltaTix.Device
{
    public class HC2_AW_V2 : HC2Base
    {
        public new static string DeviceName
        {
            get
            {
                return "HC2-AW";
            }
        }

        public new static int Version
        {
            get
            {
                return 2;
            }
        }

        public new static int FirmwareId
        {
            get
            {
                return 1003;
            }
        }

        public new static string PortTypes
        {
            get
            {
                return "USB";
            }
        }

        public new static string IxlaViaId
        {
            get
            {
                return "F6";
            }
        }

        public new static int IxlaViaMinVersion
        {
            get
            {
                // 0x0300 is 768 decimal; HC2_AW uses 0 here.
                return 0x0300;
            }
        }

        /// <summary>
        /// Same text as HC2_AW's list, but a separate literal, so editing one does not change the
        /// other.
        /// </summary>
        public override string HiddenProperties { get; } = "Display,Relais,UserProtocol,HumiUnit,Output,";

        /// <summary>
        /// Each call builds a new two-item list, Hc2AwAdjust first and Hc2TempAdjust second,
        /// replacing the Adjust value inherited from HC2Base.
        /// </summary>
        public override void InitAdjust()
        {
            Adjust = new List<IAdjust>()
            {
                new Hc2AwAdjust()
                {
                    // Driver points back at this device, so each adjuster holds a reference to the
                    // instance that built the list.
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
