/*
 * Event data carrying four string identifiers for a device: vendor ID, product ID, instance ID and
 * instance path. Each is a plain read-write property over a private field, with no checks or
 * conversion.
 */
using System;
using System.Management;

namespace rf21x_api_csharp
{
    public class EnjoyEventArgs : EventArgs
    {
        /// <summary>
        /// Every field starts as string.Empty, so reading an unset property gives an empty string
        /// rather than null, though the setters still accept null.
        /// </summary>
        private string deviceVID = string.Empty;
        private string devicePID = string.Empty;
        private string deviceInstanceID = string.Empty;
        private string deviceInstancePath = string.Empty;

        public string DeviceVID
        {
            get { return this.deviceVID; }
            set { this.deviceVID = value; }
        }
        public string DevicePID
        {
            get { return this.devicePID; }
            set { this.devicePID = value; }
        }
        public string DeviceInstanceID
        {
            get { return this.deviceInstanceID; }
            set { this.deviceInstanceID = value; }
        }

        public string DeviceInstancePath
        {
            get { return this.deviceInstancePath; }
            set { this.deviceInstancePath = value; }
        }
    }
}
