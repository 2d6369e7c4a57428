/*
 * Plain mutable state for one device: connection, quiz and modified flags, two native handles, a
 * port name and two serial-number strings, all public fields.
 */
using System;

namespace rf21x_api_csharp
{
    public class DeviceHanlder
    {
        public bool isConnected = false;
        public bool isQuizStart = false;
        public bool isModified = false;
        /// <summary>
        /// Both handles start at IntPtr.Zero; nothing in this class sets or releases them.
        /// </summary>
        public IntPtr rf21xDevice = IntPtr.Zero;//设备句柄
        public IntPtr message = IntPtr.Zero; //message 句柄
        public string port = string.Empty;//端口
        public string modDeviceSerialNumber = string.Empty; //修改的设备序列号//主要是判断修改了设备 可以实时更新list
        public string defDeviceSerialNumber = string.Empty; //默认设备序列号
        public DeviceHanlder()
        {

        }
    }
}
