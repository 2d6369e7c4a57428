/*
 * Declares static state shared by every instance of the partial class: eight answer and message
 * type references, which start null, and a dictionary of device handlers keyed by string.
 */
using System.Collections.Generic;
using System.IO.Ports;
using System.Management;
using System.Runtime.ExceptionServices;
using System.Security;
using System.Security.AccessControl;
using System.Security.Cryptography;
using System.Security.Principal;
using System.Timers;


using System.Collections.Concurrent;



namespace rf21x_api_csharp
{
    public partial class rf21x_api_Base
    {
        #region - VARIABLES -

        public static RushAnswer rushAnswer;
        public static Number number;
        public static Sequence sequence;
        public static Grade grade;
        public static SignIn signIn;
        public static Choice choices;
        public static TrueFalse trueFalse;
        public static TextMessage textMessage;

        /// <summary>
        /// The default comparer is case-sensitive, so keys that differ only in case are separate
        /// entries, and calling Add with an existing key throws.
        /// </summary>
        public static Dictionary<string, DeviceHanlder> dictDeviceHandlers = new Dictionary<string, DeviceHanlder>();

        #endregion
    }
}
