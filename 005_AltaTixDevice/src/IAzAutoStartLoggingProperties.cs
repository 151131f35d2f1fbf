/*
 * Auto start and stop flags and times that a logging device exposes.
 */
using System;

namespace AltaTix.Device
{
    public interface IAzAutoStartLoggingProperties
    {
        bool AutoStartEnable {get;set;}
        bool AutoStopEnable {get;set;}
        DateTime AutoStartTime {get;set;}
        DateTime AutoStopTime {get;set;}
    }
}
