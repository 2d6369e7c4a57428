/*
 * Holds the state kept for one device: a native handle, a port name, quiz, connection and modified
 * flags, a native message pointer, and two serial-number strings, all publicly settable with no
 * checks.
 */
using System;
using System.Runtime.ExceptionServices;
using System.Security;

namespace rf21x_api_csharp
{
    public class DeviceHanlder
    {
        #region - PROPERTIES -

        public IntPtr rf21xDevice { get; set; }
        public String port { get; set; }
        public Boolean isQuizStart { get; set; }
        public Boolean isConnected { get; set; }
        public Boolean isModified { get; set; }
        public IntPtr message;
        public String defDeviceSerialNumber { get; set; }
        public String modDeviceSerialNumber { get; set; }

        #endregion
    }
}
