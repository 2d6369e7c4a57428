/*
 * Drives RF21x keypad bases through a COM object that each method creates for itself, keeping one
 * DeviceHanlder per opened port in dictDeviceHandlers. Two static WMI watchers report the base
 * being plugged in or out as EnjoyConnectedEvent and EnjoyDisconnectEvent. The expected order is
 * connect, CreateMessageBuffer, StartQuiz, then ThreadTask, which polls each base on its own
 * thread until isPollingStopped is set; StopQuiz and Disconnect end the session. ProcessMessage
 * checks each read against the static questionType and rule settings, stores accepted answers in a
 * shared resubmit list and raises EnjoyKeyStatus. Most failures are logged to an hourly file and
 * returned as false or zero.
 */
using System;
using System.Collections.Generic;
using System.Management;
using System.Diagnostics;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.ExceptionServices;
using System.Runtime.InteropServices;
using System.Text;
using System.Text.RegularExpressions;
using System.Threading;
using System.Timers;
using System.Collections.Concurrent;
using Microsoft.Win32;

using rf21xAPILib; // COM Used

namespace rf21x_api_csharp
{
    public partial class rf21x_api_Base
    {

        #region - VARIABLES -
        // To Store Quiz Type
        public static Enums.RF21xQuizType quizType = Enums.RF21xQuizType.QT_Unknow;
        /// <summary>
        /// These settings are static and shared by every instance and every base. The current
        /// question type selects the rules ProcessMessage applies.
        /// </summary>
        public static Enums.QuestionType questionType = Enums.QuestionType.None;

        public static int lastQuizParam1 = 0;
        public static int lastQuizParam2 = 0;

        public delegate void EnjoyConnectedEventHandler(object sender, EnjoyEventArgs e);
        /// <summary>
        /// Raised by USBAdded for a plugged-in keypad base. It runs on the thread that delivers the
        /// WMI event, not the UI thread, and only on the instance whose handler the static watcher
        /// holds.
        /// </summary>
        public event EnjoyConnectedEventHandler EnjoyConnectedEvent;

        public delegate void EnjoyDisconnectedEventHandler(object sender, EnjoyEventArgs e);
        /// <summary>
        /// Raised by USBRemoved for an unplugged keypad base, with the same threading and
        /// single-instance rule as EnjoyConnectedEvent.
        /// </summary>
        public event EnjoyDisconnectedEventHandler EnjoyDisconnectEvent;

        public delegate void EnjoyKeyStatusEventHandler(object sender, EnjoyMessageEventArgs e);
        /// <summary>
        /// Raised for each accepted keypad message and for each stored answer replayed in Resubmit
        /// mode. Handlers run on a polling thread, and apart from SetId messages they run while
        /// reSubmitLock is held, so a slow handler delays the answers of every base.
        /// </summary>
        public event EnjoyKeyStatusEventHandler EnjoyKeyStatus;

        /// <summary>
        /// This holds the last accepted answer from each keypad, so it can be raised again when
        /// startMode is Resubmit; a question that may not be modified refuses a keypad already
        /// in it. It starts empty and is replaced when a polling thread starts in another mode.
        /// </summary>
        private static List<EnjoyMessageEventArgs> lstReSubmitMessages = new List<EnjoyMessageEventArgs>();
        /// <summary>
        /// Taken by ProcessMessage and by the replay in ExecuteGetMessage, so the polling threads
        /// of several bases never read or change lstReSubmitMessages at the same time.
        /// </summary>
        private static readonly object reSubmitLock = new object();
        /// <summary>
        /// Read when each polling thread begins in ExecuteGetMessage; changing it while polling
        /// runs has no effect until ThreadTask starts the threads again.
        /// </summary>
        public static Enums.StartMode startMode = Enums.StartMode.StartAfresh;

        // For Response Key Time Calculattion
        // This variable stores the millisecond 
        // sets other ellapsed all its properties
        private static Stopwatch responseKeyTimeStopwatch = new Stopwatch();

        /// <summary>
        /// Static, so one watcher serves the whole process. Its handler is bound to the instance
        /// that created it, so later instances never receive EnjoyDisconnectEvent from it.
        /// </summary>
        public static ManagementEventWatcher removeUSBEventWatcher = null;
        /// <summary>
        /// The same rule holds for plug-in events: only the first instance's USBAdded is
        /// subscribed, and only that instance raises EnjoyConnectedEvent.
        /// </summary>
        public static ManagementEventWatcher addUSBEventWatcher = null;

        #endregion

        #region - ENUMS -

        public enum RF21xMessageType
        {
            MT_Unknow,
            MT_Teacher,
            MT_Student,
            MT_SetId
        }

        /// <summary>
        /// StartQuiz and StartQuizDirectly send a member's position to the device, so QT_Single is
        /// 2, QT_Number 4 and Qt_JudgeOrVote 8. Inserting or reordering members changes the codes
        /// the bases receive.
        /// </summary>
        public enum RF21xQuizType
        {
            QT_Unknow,
            QT_Rush,
            QT_Single,
            QT_Multiple,
            QT_Number,
            QT_Text,
            QT_Classify,
            QT_Sort,
            Qt_JudgeOrVote
        }

        /// <summary>
        /// CreateDevice sends the member's position: DT_RF217 is 1, DT_RF218 2 and DT_RF219 3. No
        /// name maps to DT_RF215, and an unknown name sends 0.
        /// </summary>
        public enum RF21xDeviceType
        {
            DT_Unknow,
            DT_RF217,
            DT_RF218,
            DT_RF219,
            DT_RF215
        }

        #endregion

        #region  Precises 3.0

        /// <summary>
        /// Writes one timestamped line to the console and to the current hour's log file. Every
        /// exception is caught and reported only as false, so a logging failure never reaches the
        /// methods that use this to record their own errors.
        /// </summary>
        public static bool CreateLogFileAlongMessages(string message)
        {
            try
            {
                string logStatement, Date;

                string strYear = DateTime.Now.Year.ToString();
                string strMonth = DateTime.Now.Month.ToString();
                string strDay = DateTime.Now.Day.ToString();
                String curHour = System.DateTime.Now.TimeOfDay.Hours.ToString();
                 Date = strYear + "-" + strMonth + "-" + strDay + "-" + curHour;
                
                // One log file is made per hour, named after the year, month, day and hour without
                // zero padding. For example, 9 Mar at 14:00 gives "... 2024-3-9-14.txt". The
                // folder must already exist, or the write fails and the method returns false.
                string mHandlerLogFile = System.Environment.GetFolderPath(Environment.SpecialFolder.Personal) + "\\Dorravo\\Log\\MelreTorLog\\Rf21xlog " + Date + ".txt"; 

                // Both branches write the same line: the appending StreamWriter creates the file
                // when it is absent, and AppendText extends it when it is present.
                if (!File.Exists(mHandlerLogFile))
                {
                    // The line starts with the short date and long time in the current culture's
                    // format, then ' ==> ' and the message.
                    logStatement = System.DateTime.Now.ToShortDateString() + " " + System.DateTime.Now.ToLongTimeString() + " ==> " + message;
                    Console.WriteLine(logStatement);
                    StreamWriter sw = new StreamWriter(mHandlerLogFile, true);
                    sw.Write(logStatement + Environment.NewLine);
                    sw.Close();
                    return true;
                }
                else
                {
                    logStatement = System.DateTime.Now.ToShortDateString() + " " + System.DateTime.Now.ToLongTimeString() + " ==> " + message;
                    Console.WriteLine(logStatement);
                    StreamWriter sw = File.AppendText(mHandlerLogFile);
                    sw.Write(logStatement + Environment.NewLine);
                    sw.Close();
                    return true;
                }
            }
            catch (System.Threading.ThreadAbortException thrdExp)
            {
                // The runtime raises a ThreadAbortException again when this catch block ends, so
                // in that case the false result never reaches the caller.
                return false;
            }
            catch (Exception ex)
            {
                return false;
            }
        }

        /// <summary>
        /// Virtual so a subclass can change how the event is raised. Handlers run synchronously on
        /// the caller's thread, which for USBAdded is the WMI event thread.
        /// </summary>
        [STAThread]
        protected virtual void EnjoyConnectedEventListner(EnjoyEventArgs e)
        {
            // Like the key status event below, nothing is raised when no handler is subscribed.
            if (EnjoyConnectedEvent != null)
            {
                EnjoyConnectedEvent.Invoke(this, e);
            }
        }

        [STAThread]
        protected virtual void EnjoyDisconnectedEventListener(EnjoyEventArgs e)
        {
            // Raised synchronously from USBRemoved on the WMI event thread; with no subscriber the
            // removal passes silently.
            if (EnjoyDisconnectEvent != null)
            {
                EnjoyDisconnectEvent.Invoke(this, e);
            }
        }

        protected virtual void EnjoyKeyStatusEventLitner(EnjoyMessageEventArgs e)
        {
            // Called from the polling threads and from the Resubmit replay, so handlers must not
            // assume they are on the UI thread.
            if (EnjoyKeyStatus != null)
            {
                EnjoyKeyStatus.Invoke(this, e);
            }
        }

        /// <summary>
        /// Every instance runs both watcher setups, but only the first construction creates
        /// watchers, because the static fields are checked for null. A WMI failure is rethrown and
        /// escapes this constructor. The plug-in watcher is set up first, so if it fails the
        /// removal watcher is never set up.
        /// </summary>
        public rf21x_api_Base()
        {
            AddInsertUSBHandler();
            AddRemoveUSBHandler();
        }

        [STAThread]
        public void AddRemoveUSBHandler()
        {
            try
            {
                if (removeUSBEventWatcher == null)
                {
                    // root\CIMV2 on the local machine holds Win32_USBControllerDevice, the class
                    // that links each USB device to its controller. Privileges are enabled on the
                    // connection before the query runs.
                    ManagementScope scope = new ManagementScope("root\\CIMV2");
                    scope.Options.EnablePrivileges = true;

                    WqlEventQuery query = new WqlEventQuery();
                    query.EventClassName = "__InstanceDeletionEvent";
                    // WITHIN 1 makes WMI poll for deleted instances every second, so a removal can
                    // be reported up to about a second late.
                    query.WithinInterval = new TimeSpan(0, 0, 1);
                    query.Condition = @"TargetInstance ISA 'Win32_USBControllerdevice'";

                    // The watcher is kept in the static field and left running, so later calls
                    // do not create a second watcher.
                    removeUSBEventWatcher = new ManagementEventWatcher(scope, query);
                    removeUSBEventWatcher.EventArrived += new EventArrivedEventHandler(this.USBRemoved);
                    removeUSBEventWatcher.Start();
                }
            }
            catch (Exception e)
            {
                Console.WriteLine(e.Message);
                // After a failure the field stays set, so later calls skip setup instead of trying
                // again.
                if (removeUSBEventWatcher != null)
                {
                    removeUSBEventWatcher.Stop();
                }

                throw e;
            }
        }

        [STAThread]
        public void AddInsertUSBHandler()
        {
            try
            {
                if (addUSBEventWatcher == null)
                {
                    ManagementScope scope = new ManagementScope("root\\CIMV2");
                    scope.Options.EnablePrivileges = true;

                    WqlEventQuery query = new WqlEventQuery();
                    // Mirrors the removal setup but watches for new Win32_USBControllerDevice
                    // instances, which USBAdded receives within about a second of a plug-in.
                    query.EventClassName = "__InstanceCreationEvent";
                    query.WithinInterval = new TimeSpan(0, 0, 1);
                    query.Condition = @"TargetInstance ISA 'Win32_USBControllerdevice'";

                    addUSBEventWatcher = new ManagementEventWatcher(scope, query);
                    addUSBEventWatcher.EventArrived += new EventArrivedEventHandler(this.USBAdded);
                    addUSBEventWatcher.Start();
                }

            }
            catch (Exception e)
            {
                Console.WriteLine(e.Message);
                if (addUSBEventWatcher != null)
                {
                    addUSBEventWatcher.Stop();
                }

                throw e;
            }
        }

        [STAThread]
        public void USBAdded(object sender, EventArrivedEventArgs e)
        {
            // Runs for every USB device plugged in, not only keypad bases, so the filter below
            // decides whether an event is raised.
            Console.WriteLine("Plugged Start: " + DateTime.Now.ToString() + " " + DateTime.Now.Millisecond.ToString());

            var targetInstance = e.NewEvent["TargetInstance"] as ManagementBaseObject;
            if (targetInstance != null)
            {
                // Dependent is the WMI path of the newly attached device. Binding a
                // ManagementObject to it gives access to its properties, and the using block
                // releases it.
                using (var device = new ManagementObject(targetInstance["Dependent"].ToString()))
                {
                    // Only a DeviceID containing this exact vendor and product segment followed by
                    // a backslash goes on; DeviceID is read again for every use below.
                    if (device != null && device.GetPropertyValue("DeviceID").ToString() != String.Empty && device.GetPropertyValue("DeviceID").ToString().Contains(@"USB\VID_10C4&PID_1819\"))
                    {
                        EnjoyEventArgs args = new EnjoyEventArgs();
                        int vid_Index = device.GetPropertyValue("DeviceID").ToString().IndexOf("VID_");
                        int pid_Index = device.GetPropertyValue("DeviceID").ToString().IndexOf("PID_");
                        args.DevicePID = device.GetPropertyValue("DeviceID").ToString().Substring(pid_Index + 4, 4);
                        args.DeviceVID = device.GetPropertyValue("DeviceID").ToString().Substring(vid_Index + 4, 4);

                        args.DeviceInstanceID = "hid://" + device.GetPropertyValue("DeviceID").ToString().Substring(pid_Index + 9);
                        args.DeviceInstancePath = device.GetPropertyValue("DeviceID").ToString();

                        if (!args.DeviceInstanceID.Trim().Equals("hid://", StringComparison.CurrentCultureIgnoreCase))
                        {
                            EnjoyConnectedEventListner(args);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// A public static wrapper that walks from a drive letter to the physical disk behind it
        /// and returns that disk's serial number.
        /// </summary>
        public static string GetSerialNumber(string drive)
        {
            return getSerialNumber(drive);
        }

        private static string getSerialNumber(string drive)
        {
            string serial = String.Empty;

            // Accepts "E" or "E:" and always ends with exactly one colon. Quotes and backslashes
            // are escaped for the WQL literal. If there are several disks, the serial of the last
            // one found is returned.
            drive = drive.TrimEnd(':') + ":"; // logical drive
            string escapedDrive = drive.Replace("\\", "\\\\").Replace("'", "\\'");
            // ASSOCIATORS OF through Win32_LogicalDiskToPartition returns the partitions that hold
            // the drive. The drive is written into a quoted WQL literal, which is why quotes and
            // backslashes are escaped first.
            var logical = new ManagementObjectSearcher(string.Format(@"associators of {{Win32_LogicalDisk.DeviceID='{0}'}} where AssocClass= Win32_LogicalDiskToPartition", escapedDrive));

            foreach (ManagementObject logical_disk in logical.Get())
            {
                // Despite its name, logical_disk is a partition from the query above. This query
                // follows Win32_DiskDriveToDiskPartition to the physical drives behind it, so
                // disk_partition below is a Win32_DiskDrive.
                var partition = new ManagementObjectSearcher(string.Format(@"associators of {{Win32_DiskPartition.DeviceID='{0}'}} where AssocClass= Win32_DiskDriveToDiskPartition", logical_disk["DeviceID"]));

                foreach (ManagementObject disk_partition in partition.Get())
                {
                    // get the physical drive(s) from the partition
                    var physical = new ManagementObjectSearcher(String.Format(@"Select MediaType, PNPDeviceID, SerialNumber From Win32_DiskDrive Where DeviceID='{0}'", disk_partition["DeviceID"]).Replace(@"\", @"\\"));
                    // The drive's DeviceID, such as \\.\PHYSICALDRIVE1, has its backslashes
                    // doubled in the query text, as a WQL string literal needs, before
                    // SerialNumber is selected.
                    foreach (ManagementObject physical_disk in physical.Get())
                    {
                        // The value is kept exactly as WMI returns it, without trimming.
                        serial = physical_disk["SerialNumber"].ToString(); // Get the serial number
                    }
                }
            }

            // A drive letter that matches no disk returns an empty string, not null.
            return serial;
        }

        [STAThread]
        public void USBRemoved(object sender, EventArrivedEventArgs e)
        {
            // Runs for every USB removal. The device is identified from the text of its object
            // path rather than from property values, so no property fetch is made for a device
            // that is gone.
            Console.WriteLine("UnPlugged Start: " + DateTime.Now.ToString() + " " + DateTime.Now.Millisecond.ToString());

            var targetInstance = e.NewEvent["TargetInstance"] as ManagementBaseObject;
            if (targetInstance != null)
            {
                using (var device = new ManagementObject(targetInstance["Dependent"].ToString()))
                {
                    if (device != null)
                    {
                        string strdeviceString = device.ToString();
                        // WMI returns the path with doubled backslashes and a trailing quote. The
                        // quote is cut here, which is why the match uses doubled backslashes and
                        // the backslashes are removed from the id below.
                        strdeviceString = strdeviceString.Remove(strdeviceString.Length - 1);
                        if (strdeviceString != String.Empty && strdeviceString.Contains(@"USB\\VID_10C4&PID_1819\\"))
                        {
                            EnjoyEventArgs args = new EnjoyEventArgs();
                            int vid_Index = strdeviceString.IndexOf("VID_");
                            int pid_Index = strdeviceString.IndexOf("PID_");
                            args.DevicePID = strdeviceString.Substring(pid_Index + 4, 4);
                            args.DeviceVID = strdeviceString.Substring(vid_Index + 4, 4);

                            args.DeviceInstanceID = "hid://" + strdeviceString.Substring(pid_Index + 9).Replace("\\", "");
                            // Unlike USBAdded, DeviceInstancePath here holds the whole WMI path
                            // text with doubled backslashes, not the bare DeviceID.
                            args.DeviceInstancePath = strdeviceString;

                            if (!args.DeviceInstanceID.Trim().Equals("hid://", StringComparison.CurrentCultureIgnoreCase))
                            {
                                EnjoyDisconnectedEventListener(args);
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Scans the HKLM device enumeration for keys that match VID and PID. It builds "COM" plus
        /// the first four characters after '#' in LocationInformation, with leading zeros removed.
        /// For example, "#0005.0005..." gives COM5.
        /// </summary>
        public List<string> ComPortNames(String VID, String PID)
        {
            // The '.' matches any one character, normally the '&' between the ids. '^' anchors the
            // match at the start of the key name, and IgnoreCase lets 'vid_' match.
            String pattern = String.Format("^VID_{0}.PID_{1}", VID, PID);
            Regex _rx = new Regex(pattern, RegexOptions.IgnoreCase);
            List<string> comports = new List<string>();

            RegistryKey rk1 = Microsoft.Win32.Registry.LocalMachine;
            // Enum holds one subkey per bus, then one per hardware id, then one per device
            // instance, and the three loops walk those levels.
            RegistryKey rk2 = rk1.OpenSubKey("SYSTEM\\CurrentControlSet\\Enum");

            foreach (String s3 in rk2.GetSubKeyNames())
            {
                RegistryKey rk3 = rk2.OpenSubKey(s3);
                foreach (String s in rk3.GetSubKeyNames())
                {
                    if (_rx.Match(s).Success)
                    {
                        RegistryKey rk4 = rk3.OpenSubKey(s);
                        foreach (String s2 in rk4.GetSubKeyNames())
                        {
                            RegistryKey rk5 = rk4.OpenSubKey(s2);
                            string location = (string)rk5.GetValue("LocationInformation");
                            // A null value, from an instance without LocationInformation, or an
                            // empty one is skipped. A value of another registry type makes the
                            // string cast above throw.
                            if (!string.IsNullOrEmpty(location))
                            {
                                // Port information as in USB: #0005.0005.0000.002.000.000.000.000.000
                                string port = location.Substring(location.IndexOf('#') + 1, 4).TrimStart('0');
                                // Without a '#', IndexOf gives -1, so the first four characters
                                // are used. A port field of all zeros trims to empty and is
                                // skipped, and two instances with the same port each add an entry.
                                if (port != string.Empty)
                                {
                                    // port is a string, so the {0:####} format has no effect and
                                    // the trimmed digits go in as they are.
                                    comports.Add(String.Format("COM{0:####}", port));
                                }
                            }
                        }
                    }
                }
            }
            return comports;
        }

        /// <summary>
        /// Returns true as soon as the path text of any USB controller association contains both
        /// strings. The order is pid then vid, unlike ComPortNames and GetConnectedUsbDrives, and
        /// the match is a plain substring test with no tag or case handling.
        /// </summary>
        public bool IsUsbDeviceConnected(String pid, String vid)
        {

            using (var searcher = new ManagementObjectSearcher("Select * From Win32_USBControllerDevice"))
            using (var collection = searcher.Get())
            {
                foreach (var device in collection)
                {
                    // Convert.ToString gives the association's WMI object path, which names both
                    // the controller and the device.
                    string stringtoCompare = Convert.ToString(device);
                    if (stringtoCompare.Contains(pid) && stringtoCompare.Contains(vid))
                        return true;
                }
            }

            return false;
        }

        /// <summary>
        /// Lists keypad bases already attached and fills the same EnjoyEventArgs fields as
        /// USBAdded, so callers can handle devices present at startup like hot-plugged ones. Each
        /// controller association costs one extra WMI query.
        /// </summary>
        public List<EnjoyEventArgs> GetConnectedUsbDrives(String VID, String PID)
        {
            List<EnjoyEventArgs> enjoyArgs = new List<EnjoyEventArgs>();

            ManagementScope scope = new ManagementScope("root\\CIMV2");
            scope.Options.EnablePrivileges = true;

            ObjectQuery usbDict = new ObjectQuery("Select * From Win32_USBControllerDevice");
            ManagementObjectSearcher searchResult = new ManagementObjectSearcher(scope, usbDict);
            foreach (ManagementBaseObject found in searchResult.Get())
            {
                String nameToCompare = ((ManagementObject)found)["Dependent"].ToString();
                string quoteValue = "\"";
                string quoteReplaceValue = "'";
                // Double quotes become single quotes so the key value can be pasted into the WQL
                // query below.
                nameToCompare = nameToCompare.Replace(quoteValue, quoteReplaceValue);
                // This keeps the part after the first '=' in the Dependent path, which is the
                // quoted DeviceID, for use in the PnP query below.
                nameToCompare = nameToCompare.Split('=')[1];
                // The part after '=' is the DeviceID, already quoted and now in single quotes. Its
                // backslashes are still doubled as in the path text, which is the escaping a WQL
                // string literal needs.
                ManagementObjectSearcher searchResult1 = new ManagementObjectSearcher("Select * From Win32_PnPEntity Where DeviceID =" + nameToCompare);
                foreach (ManagementObject hidUsbFound in searchResult1.Get())
                {
                    // Here DeviceID is the unescaped value, so the match uses single backslashes,
                    // unlike USBRemoved.
                    if (hidUsbFound.GetPropertyValue("DeviceID").ToString().Contains("USB\\VID_" + VID + "&PID_" + PID + "\\"))
                    {
                        EnjoyEventArgs strBuilderenjArg = new EnjoyEventArgs();

                        String strUsbDevice = hidUsbFound["DeviceID"].ToString();
                        String[] strUsbDeviceID = strUsbDevice.Split('\\');
                        strBuilderenjArg.DeviceVID = strUsbDeviceID[1].Split('&')[0].Substring(4);
                        strBuilderenjArg.DevicePID = strUsbDeviceID[1].Split('&')[1].Substring(4);
                        strBuilderenjArg.DeviceInstanceID = "hid://" + strUsbDeviceID[2].Trim('{', '}');
                        strBuilderenjArg.DeviceInstancePath = strUsbDevice;

                        enjoyArgs.Add(strBuilderenjArg);
                    }
                }
            }
            return enjoyArgs;
        }

        /// <summary>
        /// Maps a lower-case model name to its device-type number and asks a new COM object for a
        /// native device handle, which DestroyDevice later releases. Names are matched
        /// case-sensitively, so 'RF219' sends 0. Any exception is logged and gives IntPtr.Zero,
        /// which connect treats as failure. HandleProcessCorruptedStateExceptions lets the catch
        /// blocks in these methods also receive corrupted-state exceptions, such as access
        /// violations raised in native code.
        /// </summary>
        [STAThread]
        [HandleProcessCorruptedStateExceptions]
        public IntPtr CreateDevice(string typeName)
        {
            try
            {
                int deviceType = 0;

                if (typeName.Equals("rf217"))
                {
                    deviceType = (int)RF21xDeviceType.DT_RF217;
                }
                else if (typeName.Equals("rf218"))
                {
                    deviceType = (int)RF21xDeviceType.DT_RF218;
                }
                else if (typeName.Equals("rf219"))
                {
                    deviceType = (int)RF21xDeviceType.DT_RF219;
                }

                // Cretes an object of interface for createdevie definition
                rf21xAPISimple apiObj = (rf21xAPISimple)Activator.CreateInstance(Marshal.GetTypeFromCLSID(new Guid("78D5CC86-AA76-4569-8D60-6818D825B330")));
                return apiObj.rf21x_CreateDevice(deviceType);

            }
            catch (Exception ex)
            {
                CreateLogFileAlongMessages(string.Format("Exception  in {0}.{1} Message: {2} StackTrace: {3}", MethodBase.GetCurrentMethod().DeclaringType.Name, MethodBase.GetCurrentMethod().Name, ex.Message, ex.StackTrace));
            }
            return IntPtr.Zero;
        }

        /// <summary>
        /// Clears pending messages on every base that has a device handle. It returns nothing, so
        /// failures appear only in the log.
        /// </summary>
        public void ClearMessageBuffer()
        {
            try
            {
                CreateLogFileAlongMessages(string.Format("Start  in {0}.{1} ", MethodBase.GetCurrentMethod().DeclaringType.Name, MethodBase.GetCurrentMethod().Name));

                // Cretes an object of interface for createdevie definition
                rf21xAPISimple apiObj = (rf21xAPISimple)Activator.CreateInstance(Marshal.GetTypeFromCLSID(new Guid("78D5CC86-AA76-4569-8D60-6818D825B330")));

                foreach (DeviceHanlder devices in dictDeviceHandlers.Values)
                {
                    if (devices.rf21xDevice != IntPtr.Zero)
                    {
                        // This call takes the device handle, not a message buffer from
                        // CreateMessageBuffer.
                        apiObj.rf21x_ClearMessageBuffer(devices.rf21xDevice);
                    }
                }
            }
            catch (Exception ex)
            {
                CreateLogFileAlongMessages(string.Format("Exception  in {0}.{1} Message: {2} StackTrace: {3}", MethodBase.GetCurrentMethod().DeclaringType.Name, MethodBase.GetCurrentMethod().Name, ex.Message, ex.StackTrace));
            }

            // Logged after the catch, so the end line appears whether or not an exception
            // occurred.
            CreateLogFileAlongMessages(string.Format("End  in {0}.{1} ", MethodBase.GetCurrentMethod().DeclaringType.Name, MethodBase.GetCurrentMethod().Name));
        }

        /// <summary>
        /// Releases a native device handle. The caller must stop using it and remove or clear the
        /// entry that holds it, as DisconnectSingleBaseByForce does.
        /// </summary>
        [STAThread]
        [HandleProcessCorruptedStateExceptions]
        public void DestroyDevice(IntPtr rf21x)
        {
            try
            {
                // Cretes an object of interface for createdevie definition
                rf21xAPISimple apiObj = (rf21xAPISimple)Activator.CreateInstance(Marshal.GetTypeFromCLSID(new Guid("78D5CC86-AA76-4569-8D60-6818D825B330")));

                apiObj.rf21x_DestoryDevice(rf21x);
            }
            catch (Exception ex)
            {
                CreateLogFileAlongMessages(string.Format("Exception  in {0}.{1} Message: {2} StackTrace: {3}", MethodBase.GetCurrentMethod().DeclaringType.Name, MethodBase.GetCurrentMethod().Name, ex.Message, ex.StackTrace));
            }
        }

        /// <summary>
        /// Copies the serial of the HID base at index into buffer and returns the library's result;
        /// connect() treats 1 as a base present at that index. An exception returns 0, which ends
        /// that loop.
        /// </summary>
        [HandleProcessCorruptedStateExceptions]
        public int GetHidSerialNumber(int index, StringBuilder buffer, int maxLength)
        {
            try
            {
                // Cretes an object of interface for createdevie definition
                rf21xAPISimple apiObj = (rf21xAPISimple)Activator.CreateInstance(Marshal.GetTypeFromCLSID(new Guid("78D5CC86-AA76-4569-8D60-6818D825B330")));

                string tempBuffer = string.Empty;
                int returnVal = apiObj.rf21x_GetHidSerialNumber(index, ref tempBuffer, maxLength);

                // buffer is emptied and refilled in place because connect() passes the same
                // StringBuilder for every index.
                buffer.Remove(0, buffer.Length);
                buffer.Insert(0, tempBuffer);
                return returnVal;
            }
            catch (Exception ex)
            {
                CreateLogFileAlongMessages(string.Format("Exception  in {0}.{1} Message: {2} StackTrace: {3}", MethodBase.GetCurrentMethod().DeclaringType.Name, MethodBase.GetCurrentMethod().Name, ex.Message, ex.StackTrace));
            }
            return 0;
        }

        /// <summary>
        /// Opens one base and records it under its port key. An existing entry reuses its device
        /// handle; otherwise a new device is created. The dictionary is locked so two calls cannot
        /// add the same port. Returns false on a zero handle or a failed open, and true if an
        /// exception is logged.
        /// </summary>
        [HandleProcessCorruptedStateExceptions]
        public Boolean connect(string typeName, string port, int minId, int maxId)
        {
            Boolean isConnected = true;

            try
            {
                IntPtr rf21xDevice = IntPtr.Zero;
                DeviceHanlder deviceHandler = null;

                #region - Existing Connect -
                // The lock covers lookup, device creation, open and insertion, so a concurrent
                // connect, Disconnect or DisconnectSingleBase waits for the whole sequence.
                lock (dictDeviceHandlers)
                {
                    //Retrive existing device handle
                    if (dictDeviceHandlers.TryGetValue(port, out deviceHandler))
                    {
                        rf21xDevice = deviceHandler.rf21xDevice;
                    }
                    else
                    {
                        // A new handle is made only for a port not yet tracked. typeName matters
                        // only here, so a reconnect keeps the model of the first connect.
                        rf21xDevice = CreateDevice(typeName);
                    }

                    // Cretes an object of interface for createdevie definition
                    rf21xAPISimple apiObj = (rf21xAPISimple)Activator.CreateInstance(Marshal.GetTypeFromCLSID(new Guid("78D5CC86-AA76-4569-8D60-6818D825B330")));

                    string serialNumber = string.Empty;

                    // minId and maxId go to the open call as the keypad id range; connect() with
                    // no arguments uses 0 to 400.
                    if (rf21xDevice == IntPtr.Zero)
                    {
                        isConnected = false;
                    }
                    else if (apiObj.rf21x_Open(rf21xDevice, port, minId, maxId) == 0)
                    {
                        isConnected = false;
                    }
                    else
                    {
                        // A base is added to the dictionary only after a successful open, so
                        // failed ports are never tracked.
                        if (deviceHandler == null)
                        {

                            deviceHandler = new DeviceHanlder();



                            // The last argument of rf21x_ReadDeviceSerialNumber picks the serial:
                            // the value read with 1 is stored as the default serial and the one
                            // read with 0 as the modified serial. The length passed is
                            // port.Length.
                            deviceHandler.port = port;
                            // Read Default Device Serial Number
                            apiObj.rf21x_ReadDeviceSerialNumber(rf21xDevice, port, ref serialNumber, port.Length, 1);
                            // StartQuiz later passes this value to IsRF2110Device, so it decides
                            // how Number and JudgeOrVote quizzes start on this base.
                            deviceHandler.defDeviceSerialNumber = serialNumber;

                            // serialNumber is emptied so the second read does not start from the
                            // first result.
                            serialNumber = string.Empty;
                            // Read Modified Device Serial Number
                            apiObj.rf21x_ReadDeviceSerialNumber(rf21xDevice, port, ref serialNumber, port.Length, 0);
                            deviceHandler.modDeviceSerialNumber = serialNumber;

                            deviceHandler.isQuizStart = false;
                            deviceHandler.rf21xDevice = rf21xDevice;
                            deviceHandler.isConnected = true;

                            dictDeviceHandlers.Add(port, deviceHandler);
                        }
                        else
                        {

                            // Read Default Device Serial Number
                            apiObj.rf21x_ReadDeviceSerialNumber(rf21xDevice, port, ref serialNumber, port.Length, 1);
                            // On reconnect, both reads are stored in modDeviceSerialNumber, so
                            // defDeviceSerialNumber keeps the value from the first connect.
                            deviceHandler.modDeviceSerialNumber = serialNumber;
                            serialNumber = string.Empty;

                            // Read Modified Device Serial Number
                            apiObj.rf21x_ReadDeviceSerialNumber(rf21xDevice, port, ref serialNumber, port.Length, 0);
                            deviceHandler.modDeviceSerialNumber = serialNumber;

                            deviceHandler.isQuizStart = false;
                            // rf21xDevice is not reassigned, since the handle came from this same
                            // entry.
                            deviceHandler.isConnected = true;
                        }
                    }
                }
                #endregion
            }
            catch (Exception ex)
            {
                CreateLogFileAlongMessages(string.Format("Exception  in {0}.{1} Message: {2} StackTrace: {3}", MethodBase.GetCurrentMethod().DeclaringType.Name, MethodBase.GetCurrentMethod().Name, ex.Message, ex.StackTrace));
            }
            return isConnected;
        }

        [HandleProcessCorruptedStateExceptions]
        public Boolean connect()
        {
            try
            {
                int i = 0;
                StringBuilder hidSN = new StringBuilder("");
                int MaxSN = 100;
                while (GetHidSerialNumber(i, hidSN, MaxSN) == 1)
                {
                    connect("rf219", "hid://" + hidSN.ToString(), 0, 400);
                    i++;
                }

                return true;
            }
            catch (Exception ex)
            {
                CreateLogFileAlongMessages(string.Format("Exception  in {0}.{1} Message: {2} StackTrace: {3}", MethodBase.GetCurrentMethod().DeclaringType.Name, MethodBase.GetCurrentMethod().Name, ex.Message, ex.StackTrace));
            }
            return false;
        }

        /// <summary>
        /// Restarts the answer-time stopwatch and starts the named quiz on each base with a device
        /// handle. param1 and param2 reach the device unchanged except in the RF-2110 case.
        /// </summary>
        [HandleProcessCorruptedStateExceptions]
        public Boolean StartQuiz(string quizType, int param1, int param2)
        {
            Boolean result = false;
            // One try block wraps the whole loop, so an exception on one base, for example from
            // IsRF2110Device, leaves the bases after it unstarted. The result then reflects only
            // the bases before it.
            try
            {
                // Reset.Reset (Clear Reset) and Starts the Response Key Stopwatch
                // Reset is required for starting the watch from 0
                responseKeyTimeStopwatch.Reset();
                // The keypad answer times in ProcessMessage are measured from here, so the
                // stopwatch is restarted from zero on every new quiz.
                responseKeyTimeStopwatch.Start();

                rf21xAPISimple apiObj = (rf21xAPISimple)Activator.CreateInstance(Marshal.GetTypeFromCLSID(new Guid("78D5CC86-AA76-4569-8D60-6818D825B330")));
                foreach (DeviceHanlder dHandler in dictDeviceHandlers.Values)
                {
                    if (dHandler.rf21xDevice != IntPtr.Zero)
                    {
                        // The name must match an RF21xQuizType member exactly, with the same case.
                        // Otherwise nothing is started and the method returns false. The value
                        // passed to the device is the member's position in the enum.
                        if (Enum.IsDefined(typeof(RF21xQuizType), quizType))
                        {
                            // Clearing isModified lets RushAnswer accept a new first answer from
                            // this base in this quiz.
                            dHandler.isModified = false;

                            //For RF219 Quetion Type Number and Judge or Vote does not allow param2
                            if (quizType.Equals(RF21xQuizType.QT_Number.ToString(), StringComparison.CurrentCultureIgnoreCase) || quizType.Equals(RF21xQuizType.Qt_JudgeOrVote.ToString(), StringComparison.CurrentCultureIgnoreCase))
                            {
                                // For these two quiz types, bases that pass IsRF2110Device are
                                // started as a choices quiz with param2 forced to 0. Other bases
                                // still get the requested type.
                                if (IsRF2110Device(dHandler.defDeviceSerialNumber))
                                {
                                    // Code 2 is QT_Single's position. param1 is kept and param2 is
                                    // forced to 0, and continue skips the normal start below so
                                    // the base is not started twice.
                                    if (apiObj.rf21x_StartQuiz(dHandler.rf21xDevice, 2 /*Choices*/, param1, 0) == 1)
                                    {
                                        result = true;
                                    }
                                    continue;
                                }
                            }

                            // The result is true if at least one base accepted the start, not only
                            // if all of them did.
                            if (apiObj.rf21x_StartQuiz(dHandler.rf21xDevice,
                                (int)Enum.Parse(typeof(RF21xQuizType),
                                quizType),
                                param1,
                                param2) == 1)
                            {
                                result = true;
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                CreateLogFileAlongMessages(string.Format("Exception  in {0}.{1} Message: {2} StackTrace: {3}", MethodBase.GetCurrentMethod().DeclaringType.Name, MethodBase.GetCurrentMethod().Name, ex.Message, ex.StackTrace));
            }

            return result;
        }

        /// <summary>
        /// Like StartQuiz, but hands each base a caller-prepared native buffer instead of two
        /// parameters, with no RF-2110 case. The device's return value is ignored: the result is 1
        /// once any base is sent the start, and 0 if none is or the name is not a member.
        /// </summary>
        [HandleProcessCorruptedStateExceptions]
        public int StartQuizDirectly(string quizType, IntPtr buffer)
        {
            int returnValue = 0;
            try
            {
                rf21xAPISimple apiObj = (rf21xAPISimple)Activator.CreateInstance(Marshal.GetTypeFromCLSID(new Guid("78D5CC86-AA76-4569-8D60-6818D825B330")));

                // Reset.Reset (Clear Reset) and Starts the Response Key Stopwatch
                // Reset is required for starting the watch from 0
                responseKeyTimeStopwatch.Reset();
                responseKeyTimeStopwatch.Start();

                foreach (DeviceHanlder dHandler in dictDeviceHandlers.Values)
                {
                    if (dHandler.rf21xDevice != IntPtr.Zero)
                    {
                        if (Enum.IsDefined(typeof(RF21xQuizType), quizType))
                        {
                            dHandler.isModified = false;

                            apiObj.rf21x_StartQuizDirectly(dHandler.rf21xDevice,
                                (int)Enum.Parse(typeof(RF21xQuizType),
                                quizType), buffer);
                            returnValue = 1;
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                CreateLogFileAlongMessages(string.Format("Exception  in {0}.{1} Message: {2} StackTrace: {3}", MethodBase.GetCurrentMethod().DeclaringType.Name, MethodBase.GetCurrentMethod().Name, ex.Message, ex.StackTrace));
            }
            return returnValue;
        }

        /// <summary>
        /// Sends a keypad id to the base on one port and returns the library's result; an unknown
        /// port or an exception gives 0.
        /// </summary>
        [HandleProcessCorruptedStateExceptions]
        public int SetKeypadId(string port, int keypadID)
        {
            try
            {
                // The new DeviceHanlder is only a placeholder: TryGetValue overwrites it, with
                // null when the port is absent. The same pattern appears in the methods below.
                DeviceHanlder selectedDevice = new DeviceHanlder();
                rf21xAPISimple apiObj = (rf21xAPISimple)Activator.CreateInstance(Marshal.GetTypeFromCLSID(new Guid("78D5CC86-AA76-4569-8D60-6818D825B330")));

                if (dictDeviceHandlers.TryGetValue(port, out selectedDevice))
                {
                    return apiObj.rf21x_SetKeypadId(selectedDevice.rf21xDevice, keypadID);
                }
            }
            catch (Exception ex)
            {
                CreateLogFileAlongMessages(string.Format("Exception  in {0}.{1} Message: {2} StackTrace: {3}", MethodBase.GetCurrentMethod().DeclaringType.Name, MethodBase.GetCurrentMethod().Name, ex.Message, ex.StackTrace));
            }

            return 0;
        }

        /// <summary>
        /// Returns the serial stored by connect or WriteDeviceSerialNumber, not a fresh read from
        /// the device. It returns false only for an unknown port, and sn is then left unchanged.
        /// </summary>
        public Boolean ReadDeviceSerialNumber(string port, ref string sn, Boolean isDefault)
        {
            DeviceHanlder selectedDevice = new DeviceHanlder();
            if (dictDeviceHandlers.TryGetValue(port, out selectedDevice))
            {
                if (isDefault)
                {
                    sn = selectedDevice.defDeviceSerialNumber;
                }
                else
                {
                    sn = selectedDevice.modDeviceSerialNumber;
                }
                return true;
            }
            return false;
        }

        /// <summary>
        /// Writes a new serial to the base. The stored modified serial is updated only when the
        /// library reports success, so ReadDeviceSerialNumber with isDefault false then returns it.
        /// </summary>
        [HandleProcessCorruptedStateExceptions]
        public Boolean WriteDeviceSerialNumber(string port, string sn)
        {
            try
            {
                DeviceHanlder selectedDevice = new DeviceHanlder();
                rf21xAPISimple apiObj = (rf21xAPISimple)Activator.CreateInstance(Marshal.GetTypeFromCLSID(new Guid("78D5CC86-AA76-4569-8D60-6818D825B330")));
                if (dictDeviceHandlers.TryGetValue(port, out selectedDevice))
                {
                    if (apiObj.rf21x_WriteDeviceSerialNumber(selectedDevice.rf21xDevice, port, sn))
                    {
                        selectedDevice.modDeviceSerialNumber = sn;
                        return true;
                    }
                }
            }
            catch (Exception ex)
            {
                CreateLogFileAlongMessages(string.Format("Exception  in {0}.{1} Message: {2} StackTrace: {3}", MethodBase.GetCurrentMethod().DeclaringType.Name, MethodBase.GetCurrentMethod().Name, ex.Message, ex.StackTrace));
            }
            return false;
        }

        /// <summary>
        /// Asks the base to reset its serial. The stored modDeviceSerialNumber is not changed, so
        /// it keeps the old value until the next connect reads it again.
        /// </summary>
        [HandleProcessCorruptedStateExceptions]
        public Boolean ResetDeviceSerialNumber(string port)
        {
            try
            {
                DeviceHanlder selectedDevice = new DeviceHanlder();
                rf21xAPISimple apiObj = (rf21xAPISimple)Activator.CreateInstance(Marshal.GetTypeFromCLSID(new Guid("78D5CC86-AA76-4569-8D60-6818D825B330")));

                if (dictDeviceHandlers.TryGetValue(port, out selectedDevice))
                {
                    if (apiObj.rf21x_ResetDeviceSerialNumber(selectedDevice.rf21xDevice, port))
                    {
                        return true;
                    }
                }
            }
            catch (Exception ex)
            {
                CreateLogFileAlongMessages(string.Format("Exception  in {0}.{1} Message: {2} StackTrace: {3}", MethodBase.GetCurrentMethod().DeclaringType.Name, MethodBase.GetCurrentMethod().Name, ex.Message, ex.StackTrace));
            }
            return false;
        }

        /// <summary>
        /// Freezes the answer-time stopwatch and stops the quiz on each base with a handle,
        /// returning true if at least one base returned 1. Polling threads and message buffers are
        /// left as they are.
        /// </summary>
        [HandleProcessCorruptedStateExceptions]
        public Boolean StopQuiz()
        {
            Boolean result = false;
            try
            {
                rf21xAPISimple apiObj = (rf21xAPISimple)Activator.CreateInstance(Marshal.GetTypeFromCLSID(new Guid("78D5CC86-AA76-4569-8D60-6818D825B330")));

                responseKeyTimeStopwatch.Stop();

                foreach (DeviceHanlder dHandler in dictDeviceHandlers.Values)
                {
                    if (dHandler.rf21xDevice != IntPtr.Zero)
                    {
                        if (apiObj.rf21x_StopQuiz(dHandler.rf21xDevice) == 1)
                        {
                            result = true;
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                CreateLogFileAlongMessages(string.Format("Exception  in {0}.{1} Message: {2} StackTrace: {3}", MethodBase.GetCurrentMethod().DeclaringType.Name, MethodBase.GetCurrentMethod().Name, ex.Message, ex.StackTrace));
            }
            return result;
        }

        /// <summary>
        /// Destroys the native handle and any message buffer without stopping the quiz or closing
        /// the base, then removes the entry, so the next connect on that port creates a new device.
        /// </summary>
        [STAThread]
        [HandleProcessCorruptedStateExceptions]
        public Boolean DisconnectSingleBaseByForce(string portAddress)
        {
            Boolean result = false;

            try
            {
                lock (dictDeviceHandlers)
                {
                    DeviceHanlder selectedDevice = new DeviceHanlder();
                    if (dictDeviceHandlers.TryGetValue(portAddress, out selectedDevice))
                    {
                        if (selectedDevice.rf21xDevice != IntPtr.Zero)
                        {

                            // Clearing isConnected first makes the polling loop for this base skip
                            // rf21x_GetMessage; its thread still holds the same object and runs
                            // until isPollingStopped.
                            selectedDevice.isConnected = false;

                            result = true;
                            // DestroyDevice and DestroyMessageBuffer log their own errors instead
                            // of throwing, so the entry is removed even if releasing fails.
                            DestroyDevice(selectedDevice.rf21xDevice);

                            // TO Destroy Message Buffer 
                            if (selectedDevice.message != IntPtr.Zero)
                            {
                                DestroyMessageBuffer(selectedDevice.message);
                            }

                            //To clear dictionary
                            dictDeviceHandlers.Remove(portAddress);
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                CreateLogFileAlongMessages(string.Format("Exception  in {0}.{1} Message: {2} StackTrace: {3}", MethodBase.GetCurrentMethod().DeclaringType.Name, MethodBase.GetCurrentMethod().Name, ex.Message, ex.StackTrace));
                return false;
            }

            return result;
        }

        /// <summary>
        /// Stops the quiz and then closes the base. The entry stays in the dictionary with
        /// isConnected false, so a later connect on the same port reuses the same handle.
        /// </summary>
        [HandleProcessCorruptedStateExceptions]
        public Boolean DisconnectSingleBase(string portAddress)
        {
            try
            {
                Boolean result = false;
                rf21xAPISimple apiObj = (rf21xAPISimple)Activator.CreateInstance(Marshal.GetTypeFromCLSID(new Guid("78D5CC86-AA76-4569-8D60-6818D825B330")));

                lock (dictDeviceHandlers)
                {
                    DeviceHanlder selectedDevice = new DeviceHanlder();
                    if (dictDeviceHandlers.TryGetValue(portAddress, out selectedDevice))
                    {
                        if (selectedDevice.rf21xDevice != IntPtr.Zero)
                        {
                            // Both calls must return 1. If stopping fails, close is not tried and
                            // the base stays marked connected.
                            if (apiObj.rf21x_StopQuiz(selectedDevice.rf21xDevice) == 1)
                            {
                                if (apiObj.rf21x_Close(selectedDevice.rf21xDevice) == 1)
                                {
                                    selectedDevice.isConnected = false;
                                    result = true;
                                }
                            }
                        }
                    }
                }
                return result;
            }
            catch (Exception ex)
            {
                CreateLogFileAlongMessages(string.Format("Exception  in {0}.{1} Message: {2} StackTrace: {3}", MethodBase.GetCurrentMethod().DeclaringType.Name, MethodBase.GetCurrentMethod().Name, ex.Message, ex.StackTrace));
                return false;
            }

        }

        /// <summary>
        /// Stops quizzes on all bases, then closes each base with a handle. A base whose close
        /// succeeds also has its handle and message buffer destroyed.
        /// </summary>
        [HandleProcessCorruptedStateExceptions]
        public Boolean Disconnect()
        {
            try
            {
                Boolean result = false;
                rf21xAPISimple apiObj = (rf21xAPISimple)Activator.CreateInstance(Marshal.GetTypeFromCLSID(new Guid("78D5CC86-AA76-4569-8D60-6818D825B330")));

                // StopQuiz runs outside the lock and its result is ignored, so closing is tried
                // even when stopping failed.
                StopQuiz();

                lock (dictDeviceHandlers)
                {
                    foreach (DeviceHanlder dHandler in dictDeviceHandlers.Values)
                    {
                        if (dHandler.rf21xDevice != IntPtr.Zero)
                        {
                            // Only bases that close successfully have their handle and buffer
                            // released; a base whose close fails keeps both.
                            if (apiObj.rf21x_Close(dHandler.rf21xDevice) == 1)
                            {
                                DestroyDevice(dHandler.rf21xDevice);
                                DestroyMessageBuffer(dHandler.message);
                                result = true;
                            }
                        }
                    }
                }

                // The dictionary is cleared only if at least one base closed. Bases that failed to
                // close lose their tracking along with the rest.
                if (result)
                {
                    dictDeviceHandlers.Clear();
                }
                return result;
            }
            catch (Exception ex)
            {
                CreateLogFileAlongMessages(string.Format("Exception  in {0}.{1} Message: {2} StackTrace: {3}", MethodBase.GetCurrentMethod().DeclaringType.Name, MethodBase.GetCurrentMethod().Name, ex.Message, ex.StackTrace));
                return false;
            }

        }

        /// <summary>
        /// Gives each open base one message buffer if it does not already have one. Returns true if
        /// at least one base has a buffer.
        /// </summary>
        [HandleProcessCorruptedStateExceptions]
        public Boolean CreateMessageBuffer()
        {
            try
            {
                Boolean result = false;
                rf21xAPISimple apiObj = (rf21xAPISimple)Activator.CreateInstance(Marshal.GetTypeFromCLSID(new Guid("78D5CC86-AA76-4569-8D60-6818D825B330")));

                lock (dictDeviceHandlers)
                {
                    foreach (DeviceHanlder dHandler in dictDeviceHandlers.Values)
                    {
                        if (dHandler.rf21xDevice != IntPtr.Zero)
                        {
                            if (dHandler.message == IntPtr.Zero)
                            {
                                // Each base gets its own buffer. ExecuteGetMessage skips a base
                                // whose buffer is zero, so this must run before ThreadTask for any
                                // message to be read.
                                dHandler.message = apiObj.rf21x_CreateMessageBuffer();
                            }

                            // A base that already had a buffer also counts toward the true result.
                            if (dHandler.message != IntPtr.Zero)
                            {
                                result = true;
                            }
                        }
                    }
                }
                return result;
            }
            catch (Exception ex)
            {
                CreateLogFileAlongMessages(string.Format("Exception  in {0}.{1} Message: {2} StackTrace: {3}", MethodBase.GetCurrentMethod().DeclaringType.Name, MethodBase.GetCurrentMethod().Name, ex.Message, ex.StackTrace));
                return false;
            }


        }

        /// <summary>
        /// Frees each base's buffer and zeroes the field, so a later CreateMessageBuffer makes a
        /// new one. Polling threads that are still running then skip those bases and log a line on
        /// each pass.
        /// </summary>
        [HandleProcessCorruptedStateExceptions]
        public void DestoryAllMessageBuffer()
        {
            try
            {
                rf21xAPISimple apiObj = (rf21xAPISimple)Activator.CreateInstance(Marshal.GetTypeFromCLSID(new Guid("78D5CC86-AA76-4569-8D60-6818D825B330")));

                lock (dictDeviceHandlers)
                {
                    foreach (DeviceHanlder dHandler in dictDeviceHandlers.Values)
                    {
                        if (dHandler.rf21xDevice != IntPtr.Zero)
                        {

                            apiObj.rf21x_DestoryMessageBuffer(dHandler.message);
                            dHandler.message = IntPtr.Zero;

                        }
                    }
                }
            }
            catch (Exception ex)
            {
                CreateLogFileAlongMessages(string.Format("Exception  in {0}.{1} Message: {2} StackTrace: {3}", MethodBase.GetCurrentMethod().DeclaringType.Name, MethodBase.GetCurrentMethod().Name, ex.Message, ex.StackTrace));
            }
        }

        /// <summary>
        /// Frees one buffer; the caller must clear any field that still holds the pointer.
        /// </summary>
        [STAThread]
        [HandleProcessCorruptedStateExceptions]
        public void DestroyMessageBuffer(IntPtr messagePointer)
        {
            try
            {
                rf21xAPISimple apiObj = (rf21xAPISimple)Activator.CreateInstance(Marshal.GetTypeFromCLSID(new Guid("78D5CC86-AA76-4569-8D60-6818D825B330")));
                apiObj.rf21x_DestoryMessageBuffer(messagePointer);

            }
            catch (Exception ex)
            {
                CreateLogFileAlongMessages(string.Format("Exception  in {0}.{1} Message: {2} StackTrace: {3}", MethodBase.GetCurrentMethod().DeclaringType.Name, MethodBase.GetCurrentMethod().Name, ex.Message, ex.StackTrace));
            }
        }

        [STAThread]
        [HandleProcessCorruptedStateExceptions]
        public void ThreadTask()
        {
            // Starts one STA background thread per base to poll it, then blocks until all of those
            // threads have ended. The caller stays blocked until isPollingStopped is set.
            List<Thread> threads = new List<Thread>();
            try
            {
                CreateLogFileAlongMessages(String.Format("Start In {0} .{1} is Polling Stopped = {2}", MethodBase.GetCurrentMethod().DeclaringType.Name, MethodBase.GetCurrentMethod().Name, isPollingStopped.ToString()));

                // The lock is held only while threads are created, so the set of polled bases is
                // fixed here. A base connected later is not polled until ThreadTask runs again.
                lock (dictDeviceHandlers)
                {
                    foreach (var _deviceHandler in dictDeviceHandlers.Values)
                    {
                        // Each thread captures its own loop variable, which is safe because C# 5
                        // and later give each foreach iteration a fresh variable.
                        Thread t = new Thread(delegate ()
                        {
                            ExecuteGetMessage(_deviceHandler);
                        });
                        // Background threads do not keep the process alive, and each thread runs
                        // in an STA apartment, where it creates its own COM object.
                        t.IsBackground = true;
                        t.SetApartmentState(ApartmentState.STA);
                        t.Start();
                        threads.Add(t);
                    }
                }

                // Checks every 100 ms; with an empty dictionary no thread exists and the method
                // returns at once.
                while (true)
                {
                    if (!threads.Any(x => x.IsAlive))
                        break;
                    Thread.Sleep(100);
                }
            }
            catch (Exception ex)
            {
                CreateLogFileAlongMessages(string.Format("Exception - Main Thread - Iterating Dictionary in {0}.{1} Message: {2} StackTrace: {3}", MethodBase.GetCurrentMethod().DeclaringType.Name, MethodBase.GetCurrentMethod().Name, ex.Message, ex.StackTrace));

            }
            finally
            {
                CreateLogFileAlongMessages(string.Format("Finally in {0}.{1}", MethodBase.GetCurrentMethod().DeclaringType.Name, MethodBase.GetCurrentMethod().Name));
            }
        }

        [STAThread]
        [HandleProcessCorruptedStateExceptions]
        public void ExecuteGetMessage(DeviceHanlder deviceHandler)
        {
            DeviceHanlder selectedDevice = new DeviceHanlder();
            rf21xAPISimple comLocal;

            try
            {
                #region - Resubmit or New -
                // In Resubmit mode the stored answers are raised again before polling. Each
                // polling thread does this, so with several bases every stored answer is raised
                // once per base. In any other mode the list is replaced with an empty one, which
                // clears answers from the previous quiz.
                lock (reSubmitLock)
                {
                    if (startMode == Enums.StartMode.Resubmit)
                    {
                        foreach (EnjoyMessageEventArgs msg in lstReSubmitMessages)
                        {
                            EnjoyKeyStatusEventLitner(msg);
                        }
                    }
                    else
                    {
                        lstReSubmitMessages = new List<EnjoyMessageEventArgs>();
                    }
                }
                #endregion

                #region - Starting polling .. -
                // Each polling thread creates its own COM object and passes it to ProcessMessage,
                // so one object is never shared between bases.
                comLocal = (rf21xAPISimple)Activator.CreateInstance(Marshal.GetTypeFromCLSID(new Guid("78D5CC86-AA76-4569-8D60-6818D825B330")));

                // This polls without any sleep between calls. The only way out is
                // isPollingStopped, which is checked before and after each read.
                while (true)
                {
                    try
                    {
                        try
                        {
                            #region - Stop thread on polling stop -
                            if (isPollingStopped)
                            {
                                CreateLogFileAlongMessages(String.Format("Stop polling In {0} .{1} is Polling Stopped = {2}", MethodBase.GetCurrentMethod().DeclaringType.Name, MethodBase.GetCurrentMethod().Name, isPollingStopped.ToString()));
                                break;
                            }
                            #endregion

                            // A zero handle or buffer does not end the thread: the loop logs and
                            // tries again at once, so a buffer created later by
                            // CreateMessageBuffer is picked up.
                            if (deviceHandler.rf21xDevice == IntPtr.Zero || deviceHandler.message == IntPtr.Zero)
                            {
                                CreateLogFileAlongMessages(MethodBase.GetCurrentMethod().DeclaringType.Name + "." + MethodBase.GetCurrentMethod().Name + " - Before Vote  Message Location Rf21xDevice location " + deviceHandler.rf21xDevice.ToString() + " Message Location " + deviceHandler.message.ToString());
                            }
                            else
                            {
                                // A base cleared by DisconnectSingleBase or
                                // DisconnectSingleBaseByForce keeps looping here without reading
                                // until polling stops.
                                if (deviceHandler.isConnected)
                                {
                                    // The COM call may replace the message pointer in place, which
                                    // is why message is a field and not a property.
                                    if (comLocal.rf21x_GetMessage(deviceHandler.rf21xDevice, ref deviceHandler.message) == 1)
                                    {

                                        if (deviceHandler.rf21xDevice == IntPtr.Zero || deviceHandler.message == IntPtr.Zero)
                                        {
                                            CreateLogFileAlongMessages(MethodBase.GetCurrentMethod().DeclaringType.Name + "." + MethodBase.GetCurrentMethod().Name + " - After Vote Received Message Location Rf21xDevice location " + deviceHandler.rf21xDevice.ToString() + " Message Location " + deviceHandler.message.ToString());
                                        }
                                        else
                                        {
                                            selectedDevice = deviceHandler;

                                            // The port string becomes the HIDSN that
                                            // EnjoyKeyStatus handlers receive.
                                            ProcessMessage(selectedDevice, deviceHandler.port, deviceHandler.message, comLocal);
                                        }
                                    }
                                }
                            }
                        }
                        catch (ThreadAbortException thrdExp)
                        {
                            // The runtime raises a ThreadAbortException again when its catch block
                            // ends, so this line is logged and the abort still ends the thread.
                            CreateLogFileAlongMessages(String.Format("Normal_Exception 1 in {0}.{1} Message: {2} StackTrace: {3}", MethodBase.GetCurrentMethod().DeclaringType.Name, MethodBase.GetCurrentMethod().Name, thrdExp.Message, thrdExp.StackTrace));
                        }
                        catch (Exception ex)
                        {
                            CreateLogFileAlongMessages(String.Format("Exception 1 in Iterating Dictionary in {0}.{1} Message: {2} StackTrace: {3}", MethodBase.GetCurrentMethod().DeclaringType.Name + " Rf21xDevice location " + deviceHandler.rf21xDevice.ToString() + " Message Location " + deviceHandler.message.ToString(), MethodBase.GetCurrentMethod().Name, ex.Message, ex.StackTrace));
                        }

                        #region - Stop thread on polling stop -
                        // Checking again after the read means a stop set during a read ends the
                        // thread without another read.
                        if (isPollingStopped)
                        {
                            CreateLogFileAlongMessages(String.Format("Stop polling In {0} .{1} is Polling Stopped = {2}", MethodBase.GetCurrentMethod().DeclaringType.Name, MethodBase.GetCurrentMethod().Name, isPollingStopped.ToString()));
                            break;
                        }
                        #endregion
                    }
                    catch (ThreadAbortException thrdExp)
                    {
                        CreateLogFileAlongMessages(String.Format("Normal_Exception 2 in {0}.{1} Message: {2} StackTrace: {3}", MethodBase.GetCurrentMethod().DeclaringType.Name, MethodBase.GetCurrentMethod().Name, thrdExp.Message, thrdExp.StackTrace));
                    }
                    catch (Exception ex)
                    {
                        CreateLogFileAlongMessages(String.Format("Exception 2 in {0}.{1} Message: {2} StackTrace: {3}", MethodBase.GetCurrentMethod().DeclaringType.Name, MethodBase.GetCurrentMethod().Name, ex.Message, ex.StackTrace));
                    }
                }
                #endregion
            }
            catch (ThreadAbortException thrdExp)
            {
                CreateLogFileAlongMessages(String.Format("Normal_Exception 3 in {0}.{1} Message: {2} StackTrace: {3}", MethodBase.GetCurrentMethod().DeclaringType.Name, MethodBase.GetCurrentMethod().Name, thrdExp.Message, thrdExp.StackTrace));
            }
            catch (Exception ex)
            {
                CreateLogFileAlongMessages(String.Format("Exception 4 in {0}.{1} Message: {2} StackTrace: {3}", MethodBase.GetCurrentMethod().DeclaringType.Name, MethodBase.GetCurrentMethod().Name, ex.Message, ex.StackTrace));
            }
        }

        /// <summary>
        /// Checks one keypad message against the rules of the current question type and, if it
        /// passes, records it in the resubmit list and raises EnjoyKeyStatus. A rejected message is
        /// dropped without an event or a log line. The switch reads the static questionType and the
        /// static rule objects, so they must be set before polling starts.
        /// </summary>
        private void ProcessMessage(DeviceHanlder selectedDevice, string localHIDSN, IntPtr localMessage, rf21xAPISimple comLocal)
        {
            try
            {
                CreateLogFileAlongMessages(string.Format("Start  in {0}.{1} ", MethodBase.GetCurrentMethod().DeclaringType.Name, MethodBase.GetCurrentMethod().Name));

                // This passes if either the device handle or the message pointer is non-zero, so
                // it only skips the case where both are zero.
                if (!(selectedDevice.rf21xDevice == IntPtr.Zero) || !(localMessage == IntPtr.Zero))
                {
                    EnjoyMessageEventArgs objEvMessage = new EnjoyMessageEventArgs();
                    // All fields are read from the same buffer before any rule runs, and the type
                    // number is cast straight to Enums.RF21xMessageType.
                    objEvMessage.MessageType = (Enums.RF21xMessageType)comLocal.rf21x_GetMessageType(localMessage);
                    objEvMessage.KeypadId = comLocal.rf21x_GetKeypadId(localMessage);
                    objEvMessage.QuizType = comLocal.rf21x_GetQuizType(localMessage);
                    objEvMessage.HIDSN = localHIDSN;
                    // The ANSI text is copied into a managed string. A zero pointer gives null
                    // Data, and the rules below that read Data would then throw into the catch and
                    // drop the message.
                    objEvMessage.Data = Marshal.PtrToStringAnsi(comLocal.rf21x_GetData(localMessage));
                    // The time is in whole seconds since the last StartQuiz or StartQuizDirectly,
                    // with the fraction cut off. For example, 2999 ms gives 2. After StopQuiz the
                    // stopwatch is stopped, so later messages all get the same frozen value.
                    objEvMessage.KeyTime = responseKeyTimeStopwatch.ElapsedMilliseconds / 1000L;

                    // SetId messages skip every answer rule and are always forwarded. They are not
                    // added to the resubmit list.
                    if (objEvMessage.MessageType == Enums.RF21xMessageType.MT_SetId)
                    {
                        // This event runs without reSubmitLock, unlike the answer events below.
                        EnjoyKeyStatusEventLitner(objEvMessage);
                    }
                    else
                    {
                        // The lock spans the rule checks, the list update and the event, so two
                        // bases cannot both pass the no-modify check for the same keypad.
                        lock (reSubmitLock)
                        {
                            // questionType is read on every message, so changing it mid-quiz
                            // applies from the next message.
                            switch (questionType)
                            {
                                case Enums.QuestionType.Choices:
                                    {
                                        // Fewer choices are allowed
                                        if (choices.LessEnabled == Enums.LessEnabled.Allowed)
                                        {
                                            // Length of message should not exceed Options
                                            if (objEvMessage.Data.Length > choices.OptionalN)
                                            {
                                                // With OptionalN 3, '12' and '123' pass this length
                                                // check, while '1234' stops here.
                                                break;
                                            }

                                            int selectedChoice = -1;

                                            // If TryParse fails it sets selectedChoice to 0, not -1,
                                            // so the letter branch below only runs when the data
                                            // parses as -1. A letter answer such as "B" reaches the
                                            // digit checks as 0.
                                            int.TryParse(objEvMessage.Data, out selectedChoice);
                                            if (selectedChoice == -1)
                                            {
                                                // The letter is mapped to its position in the
                                                // alphabet. For example, 'A' gives 1 and 'C' gives 3.
                                                // Only the first character is used.
                                                objEvMessage.Data = (objEvMessage.Data[0] - 'A' + 1).ToString();
                                                selectedChoice = Convert.ToInt32(objEvMessage.Data);
                                            }

                                            // Every decimal digit must be no greater than Options and
                                            // must not repeat. For example, with Options 4, 132 passes
                                            // but 122 and 152 fail.
                                            if (!CheckNumberDigitsWithNoRepeating(selectedChoice, choices.Options))
                                            {
                                                break;
                                            }

                                            if (!CheckNumberDigits(selectedChoice, choices.Options))
                                            {
                                                break;
                                            }

                                            // Modifications are allowed
                                            if (choices.ModifyMode == Enums.ModifyMode.Modifiable)
                                            {
                                                // Only the latest answer is kept for each keypad, so a
                                                // changed answer replaces the earlier one rather than
                                                // adding to it.
                                                lstReSubmitMessages.RemoveAll(x => x.KeypadId == objEvMessage.KeypadId);
                                                lstReSubmitMessages.Add(objEvMessage);
                                                EnjoyKeyStatusEventLitner(objEvMessage);
                                                break;
                                            }

                                            // Modifications are not allowed
                                            if (lstReSubmitMessages.Exists(x => x.KeypadId == objEvMessage.KeypadId))
                                            {
                                                break;
                                            }
                                            else
                                            {
                                                selectedDevice.isModified = true;
                                                lstReSubmitMessages.RemoveAll(x => x.KeypadId == objEvMessage.KeypadId);
                                                lstReSubmitMessages.Add(objEvMessage);
                                                EnjoyKeyStatusEventLitner(objEvMessage);
                                            }
                                        }
                                        else
                                        {
                                            // Length of message and Options should be same
                                            if (objEvMessage.Data.Length != choices.OptionalN)
                                            {
                                                // Every LessEnabled value other than Allowed,
                                                // Repeated included, comes to this exact-length
                                                // branch. With OptionalN 2, '13' goes on, while '1'
                                                // and '123' stop here.
                                                break;
                                            }

                                            int selectedChoice = -1;

                                            int.TryParse(objEvMessage.Data, out selectedChoice);
                                            if (selectedChoice == -1)
                                            {
                                                objEvMessage.Data = (objEvMessage.Data[0] - 'A' + 1).ToString();
                                                selectedChoice = Convert.ToInt32(objEvMessage.Data);
                                            }

                                            if (!CheckNumberDigitsWithNoRepeating(selectedChoice, choices.Options))
                                            {
                                                break;
                                            }

                                            if (!CheckNumberDigits(selectedChoice, choices.Options))
                                            {
                                                break;
                                            }


                                            // Modifications are allowed
                                            if (choices.ModifyMode == Enums.ModifyMode.Modifiable)
                                            {
                                                lstReSubmitMessages.RemoveAll(x => x.KeypadId == objEvMessage.KeypadId);
                                                lstReSubmitMessages.Add(objEvMessage);
                                                EnjoyKeyStatusEventLitner(objEvMessage);
                                                break;
                                            }

                                            // Modifications are not allowed
                                            if (lstReSubmitMessages.Exists(x => x.KeypadId == objEvMessage.KeypadId))
                                            {
                                                break;
                                            }
                                            else
                                            {
                                                selectedDevice.isModified = true;
                                                lstReSubmitMessages.RemoveAll(x => x.KeypadId == objEvMessage.KeypadId);
                                                lstReSubmitMessages.Add(objEvMessage);
                                                EnjoyKeyStatusEventLitner(objEvMessage);
                                            }
                                        }

                                        break;
                                    }

                                case Enums.QuestionType.Grade:
                                    {
                                        // Grade answers are accepted only while the static quizType is
                                        // QT_Single, as Grade.Start stores it. Note that StartQuiz takes a
                                        // string and does not set this field.
                                        if (quizType != Enums.RF21xQuizType.QT_Single)
                                        {
                                            break;
                                        }

                                        if (!IsNumeric(objEvMessage.Data, NumberStyles.Integer))
                                        {
                                            // A non-numeric answer becomes its alphabet position, so
                                            // "A" becomes 1. Convert.ToInt32 below throws on any other
                                            // non-numeric result; the catch logs it and drops the
                                            // message.
                                            objEvMessage.Data = (objEvMessage.Data[0] - 'A' + 1).ToString();
                                        }

                                        int gradeValue = Convert.ToInt32(objEvMessage.Data);

                                        // A key value of 0 counts as 10. For example, with
                                        // NumericalGrade 10, sending "0" records a grade of 10.
                                        if (gradeValue == 0)
                                        {
                                            // Only gradeValue becomes 10; Data still holds '0', so
                                            // handlers receive the key as it was sent.
                                            gradeValue = 10;
                                        }

                                        // Negative values fail the lower bound. With
                                        // NumericalGrade 5, the '0' key becomes 10 and is
                                        // rejected.
                                        if (gradeValue < 0 || gradeValue > grade.NumericalGrade)
                                        {
                                            break;
                                        }

                                        // Modifications are allowed
                                        if (grade.ModifyMode == Enums.ModifyMode.Modifiable)
                                        {
                                            lstReSubmitMessages.RemoveAll(x => x.KeypadId == objEvMessage.KeypadId);
                                            lstReSubmitMessages.Add(objEvMessage);
                                            EnjoyKeyStatusEventLitner(objEvMessage);
                                            break;
                                        }

                                        // Modifications are not allowed
                                        if (lstReSubmitMessages.Exists(x => x.KeypadId == objEvMessage.KeypadId))
                                        {
                                            break;
                                        }
                                        else
                                        {
                                            selectedDevice.isModified = true;
                                            lstReSubmitMessages.RemoveAll(x => x.KeypadId == objEvMessage.KeypadId);
                                            lstReSubmitMessages.Add(objEvMessage);
                                            EnjoyKeyStatusEventLitner(objEvMessage);
                                        }

                                        break;
                                    }

                                case Enums.QuestionType.Sequence:
                                    {
                                        // Data is passed on unchanged, letters included, because
                                        // isValidSequenceMessage works on its own copy; the static
                                        // sequence settings decide the result.
                                        if (!isValidSequenceMessage(objEvMessage.Data))
                                        {
                                            break;
                                        }

                                        // Modifications are allowed
                                        if (sequence.ModifyMode == Enums.ModifyMode.Modifiable)
                                        {
                                            lstReSubmitMessages.RemoveAll(x => x.KeypadId == objEvMessage.KeypadId);
                                            lstReSubmitMessages.Add(objEvMessage);
                                            EnjoyKeyStatusEventLitner(objEvMessage);
                                            break;
                                        }

                                        // Modifications are not allowed
                                        if (lstReSubmitMessages.Exists(x => x.KeypadId == objEvMessage.KeypadId))
                                        {
                                            break;
                                        }
                                        else
                                        {
                                            selectedDevice.isModified = true;
                                            lstReSubmitMessages.RemoveAll(x => x.KeypadId == objEvMessage.KeypadId);
                                            lstReSubmitMessages.Add(objEvMessage);
                                            EnjoyKeyStatusEventLitner(objEvMessage);
                                        }

                                        break;
                                    }

                                case Enums.QuestionType.Number:
                                    {
                                        // Number answers are taken only while the static quizType
                                        // is QT_Number, so it must be set before polling for any
                                        // answer to pass.
                                        if (quizType != Enums.RF21xQuizType.QT_Number)
                                        {
                                            break;
                                        }

                                        if (!IsNumeric(objEvMessage.Data, NumberStyles.Integer))
                                        {
                                            // No 0-to-10 swap is made here. A letter is rewritten
                                            // to its number before the range check, so 'B' with
                                            // Min 1 and Max 5 passes as '2'.
                                            objEvMessage.Data = (objEvMessage.Data[0] - 'A' + 1).ToString();
                                        }

                                        // Min and Max are both inclusive. Letters are first mapped as
                                        // 'A' to 1.
                                        if (Convert.ToInt32(objEvMessage.Data) < number.Min || Convert.ToInt32(objEvMessage.Data) > number.Max)
                                        {
                                            break;
                                        }

                                        // Modifications are allowed
                                        if (number.ModifyMode == Enums.ModifyMode.Modifiable)
                                        {
                                            lstReSubmitMessages.RemoveAll(x => x.KeypadId == objEvMessage.KeypadId);
                                            lstReSubmitMessages.Add(objEvMessage);
                                            EnjoyKeyStatusEventLitner(objEvMessage);
                                            break;
                                        }

                                        // Modifications are not allowed
                                        if (lstReSubmitMessages.Exists(x => x.KeypadId == objEvMessage.KeypadId))
                                        {
                                            break;
                                        }
                                        else
                                        {
                                            selectedDevice.isModified = true;
                                            lstReSubmitMessages.RemoveAll(x => x.KeypadId == objEvMessage.KeypadId);
                                            lstReSubmitMessages.Add(objEvMessage);
                                            EnjoyKeyStatusEventLitner(objEvMessage);
                                        }

                                        break;
                                    }

                                case Enums.QuestionType.RushAnswer:
                                    {
                                        // Modifications are not allowed
                                        if (selectedDevice.isModified == true)
                                        {
                                            // isModified is per base, so each base forwards its
                                            // own first answer; StartQuiz and StartQuizDirectly
                                            // clear the flag.
                                            break;
                                        }
                                        else
                                        {
                                            selectedDevice.isModified = true;
                                            // Rush answers are stored as "A" whatever the key sent, so
                                            // only the first one per base, and its KeypadId, matters.
                                            objEvMessage.Data = "A";
                                            lstReSubmitMessages.RemoveAll(x => x.KeypadId == objEvMessage.KeypadId);
                                            lstReSubmitMessages.Add(objEvMessage);
                                            EnjoyKeyStatusEventLitner(objEvMessage);
                                        }

                                        break;
                                    }

                                case Enums.QuestionType.SignIn:
                                    {
                                        // Sign-in accepts only a single 'A' or 'a', which is recorded
                                        // as "1". No modify check applies, so the same keypad may sign
                                        // in again and replace its earlier entry.
                                        if (objEvMessage.Data.Length == 1)
                                        {
                                            if (objEvMessage.Data.ToUpper() == "A")
                                            {
                                                objEvMessage.Data = "1";
                                            }
                                            else
                                            {
                                                break;
                                            }
                                        }
                                        else
                                        {
                                            break;
                                        }

                                        lstReSubmitMessages.RemoveAll(x => x.KeypadId == objEvMessage.KeypadId);
                                        lstReSubmitMessages.Add(objEvMessage);
                                        EnjoyKeyStatusEventLitner(objEvMessage);
                                        break;
                                    }

                                case Enums.QuestionType.TrueFalse:
                                    {
                                        // Modifications are allowed
                                        if (trueFalse.ModifyMode == Enums.ModifyMode.Modifiable)
                                        {
                                            // TrueFalse applies no check to the data itself; any
                                            // key value reaches handlers, subject only to the
                                            // modify rule.
                                            lstReSubmitMessages.RemoveAll(x => x.KeypadId == objEvMessage.KeypadId);
                                            lstReSubmitMessages.Add(objEvMessage);
                                            EnjoyKeyStatusEventLitner(objEvMessage);
                                            break;
                                        }

                                        // Modifications are not allowed
                                        if (lstReSubmitMessages.Exists(x => x.KeypadId == objEvMessage.KeypadId))
                                        {
                                            break;
                                        }
                                        else
                                        {
                                            selectedDevice.isModified = true;
                                            lstReSubmitMessages.RemoveAll(x => x.KeypadId == objEvMessage.KeypadId);
                                            lstReSubmitMessages.Add(objEvMessage);
                                            EnjoyKeyStatusEventLitner(objEvMessage);
                                        }

                                        break;
                                    }

                                case Enums.QuestionType.Message:
                                    {
                                        // Text messages are accepted as they arrive, with only empty
                                        // or null data rejected.
                                        if (string.IsNullOrEmpty(objEvMessage.Data))
                                        {
                                            break;
                                        }

                                        lstReSubmitMessages.RemoveAll(x => x.KeypadId == objEvMessage.KeypadId);
                                        lstReSubmitMessages.Add(objEvMessage);
                                        EnjoyKeyStatusEventLitner(objEvMessage);
                                        break;
                                    }

                                // Question types with no rules of their own, including None, forward
                                // every message.
                                default:
                                    {
                                        lstReSubmitMessages.RemoveAll(x => x.KeypadId == objEvMessage.KeypadId);
                                        lstReSubmitMessages.Add(objEvMessage);
                                        EnjoyKeyStatusEventLitner(objEvMessage);
                                        break;
                                    }
                            }
                        }
                    }
                }

            }
            catch (Exception ex)
            {
                // An exception, such as indexing an empty Data at [0] or a failed Convert, drops
                // this message after logging, and polling goes on.
                CreateLogFileAlongMessages(string.Format("Exception in {0}.{1} Message: {2} StackTrace: {3}", MethodBase.GetCurrentMethod().DeclaringType.Name, MethodBase.GetCurrentMethod().Name, ex.Message, ex.StackTrace));
            }

            CreateLogFileAlongMessages(string.Format("End  in {0}.{1} ", MethodBase.GetCurrentMethod().DeclaringType.Name, MethodBase.GetCurrentMethod().Name));
        }
        /// <summary>
        /// Returns false as soon as any character appears twice. An empty string returns true.
        /// </summary>
        private bool isStringWithUniqueChars(string str)
        {
            bool isUniqueString = true;
            Dictionary<char, char> dictNoDup = new Dictionary<char, char>();

            for (int i = 0; i < str.Length; i++)
            {
                // The check is case-sensitive, so '1a1' fails while 'aA' passes.
                if (dictNoDup.ContainsKey(str[i]))
                {
                    isUniqueString = false;
                    break;
                }
                else
                {
                    dictNoDup.Add(str[i], str[i]);
                }
            }

            return isUniqueString;
        }

        /// <summary>
        /// Checks that no digit in the answer is above sequence.OptionalN. A non-numeric answer is
        /// first reduced to the alphabet position of its first letter, so "C" is treated as "3".
        /// </summary>
        private bool isValidInputFormat(string str)
        {
            // With sequence.OptionalN 4, '2413' has a largest digit of 4 and passes, while '2513'
            // fails.
            int selectedChoicesMaxCount = 0;
            int selectedChoices = 0;

            if (!IsNumeric(str, NumberStyles.Any))
            {
                // Only the first character is kept, so 'CA' is checked as '3'; a lower-case 'c'
                // gives 35.
                str = (str[0] - 'A' + 1).ToString();
            }

            for (int j = 0; j < str.Length; j++)
            {
                // Each character must be a digit. A sign or decimal point that passed
                // NumberStyles.Any makes Convert.ToInt16 throw.
                selectedChoices = Convert.ToInt16(str[j].ToString());
                if (selectedChoices > selectedChoicesMaxCount)
                {
                    selectedChoicesMaxCount = selectedChoices;
                }
            }

            //Invalid Choice
            if (selectedChoicesMaxCount > sequence.OptionalN)
            {
                return false;
            }

            return true;
        }

        /// <summary>
        /// The answer may never be longer than OptionalCount. LessEnabled then chooses the
        /// remaining rules: Allowed needs unique digits within range, Disallowed also needs the
        /// exact length, and Repeated only needs digits within range. Any other value rejects the
        /// answer.
        /// </summary>
        private bool isValidSequenceMessage(string data)
        {
            bool returnVal = false;

            // OptionalCount limits the number of characters, while OptionalN, checked in
            // isValidInputFormat, limits each digit's value.
            if (data.Length > sequence.OptionalCount)
            {
                return false;
            }

            // Fewer choices allowed
            if (sequence.LessEnabled == Enums.LessEnabled.Allowed)
            {
                if (!isStringWithUniqueChars(data))
                {
                    return false;
                }

                if (!isValidInputFormat(data))
                {
                    return false;
                }

                return true;
            }

            // Fewer choices not allowed
            if (sequence.LessEnabled == Enums.LessEnabled.Disallowed)
            {
                // With OptionalCount 4, '2143' passes this length check and '214' fails it.
                if (data.Length != sequence.OptionalCount)
                {
                    return false;
                }

                if (!isStringWithUniqueChars(data))
                {
                    return false;
                }

                if (!isValidInputFormat(data))
                {
                    return false;
                }

                return true;
            }

            // Repeated choices allowed
            if (sequence.LessEnabled == Enums.LessEnabled.Repeated)
            {
                // Repeated skips the uniqueness test, so '1123' passes if no digit exceeds
                // OptionalN.
                if (!isValidInputFormat(data))
                {
                    return false;
                }

                return true;
            }

            return returnVal;
        }

        /// <summary>
        /// Grade and Number pass NumberStyles.Integer and isValidInputFormat passes Any; null or
        /// empty input returns false.
        /// </summary>
        public bool IsNumeric(string val, NumberStyles NumberStyle)
        {
            Double result;
            // The check uses the current culture, so separators such as ',' or '.' are judged by
            // the machine's locale settings.
            return Double.TryParse(val, NumberStyle, CultureInfo.CurrentCulture, out result);
        }

        /// <summary>
        /// Returns true if every decimal digit of paramVal is at most paramNum. A value of 0 checks
        /// a single 0 digit. A negative value gives negative remainders, which always pass.
        /// </summary>
        public bool CheckNumberDigits(int paramVal, int paramNum)
        {
            // Digits are checked from the right. For 305 with paramNum 5, the digits 5, 0 and 3
            // all pass.
            int val = paramVal;
            bool returnVal = true;
            do
            {
                if (val % 10 > paramNum)
                {
                    return false;
                }
                val = val / 10;
            } while (val != 0);

            return returnVal;
        }

        /// <summary>
        /// This works like CheckNumberDigits but also rejects any repeated digit. For example, 121
        /// fails.
        /// </summary>
        public bool CheckNumberDigitsWithNoRepeating(int paramVal, int paramNum)
        {
            // The value is an int, so leading zeros of the key data are lost: '012' is parsed as
            // 12, and its 0 is never checked.
            int val = paramVal;
            List<string> digits = new List<string>();
            bool returnVal = true;
            do
            {
                int digit = val % 10;
                if (digit > paramNum || digits.Contains(digit.ToString()))
                {
                    return false;
                }
                digits.Add(digit.ToString());
                val = val / 10;
            } while (val != 0);

            return returnVal;
        }

        public bool CheckAlphabetInRange(string paramVal, int paramNum)
        {
            // Upper-casing makes 'b' compare as 'B', and characters below 'A', such as digits,
            // always pass the bound.
            string val = paramVal.ToUpper();
            for (int i = 0; i < val.Length; i++)
            {
                // The bound allows paramNum + 1 letters. For example, with paramNum 2, 'A' through
                // 'C' pass and 'D' fails.
                if (val[i] > ('A' + paramNum))
                {
                    return false;
                }
            }
            return true;
        }

        public bool CheckAlphabetInRangeWithNoRepeating(string paramVal, int paramNum)
        {
            // Repeats are found after upper-casing, so 'aA' fails.
            string val = paramVal.ToUpper();
            List<char> digits = new List<char>();
            foreach (char digit in val)
            {
                if (digit > ('A' + paramNum) || digits.Contains(digit))
                {
                    return false;
                }
                digits.Add(digit);
            }
            return true;
        }

        /// <summary>
        /// A base counts as this model when its default serial number starts with "900". A serial
        /// shorter than 3 characters makes Substring throw.
        /// </summary>
        private Boolean IsRF2110Device(string BaseSN)
        {
            //If plug device is RF-2110
            if (BaseSN.Substring(0, 3).Equals("900", StringComparison.CurrentCultureIgnoreCase))
                return true;
            else
                return false;
        }
        #endregion

        #region - PROPERTIES -
        /// <summary>
        /// Polling threads read this flag between reads. Setting it to true ends every
        /// ExecuteGetMessage loop, and with them ThreadTask.
        /// </summary>
        public bool isPollingStopped { get; set; }
        #endregion

    }
}
