/*
 * Declares a COM coclass whose methods are all extern InternalCall, so the runtime sends each call
 * to the COM object registered under the Guid and no managed body runs. The ComSourceInterfaces
 * string names the event interface the object raises, and the class implements that interface's
 * event counterpart so managed handlers can attach to it. Methods are bound by DispId, starting at
 * 201 with the BaseConnection setter. String arguments and results cross the boundary as BSTRs.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace TorteNix {

    [ComSourceInterfaces("TorteNix.IKeypadManageEvents\0\0")]
    [ClassInterface(ClassInterfaceType.None)]
    [TypeLibType(TypeLibTypeFlags.FCanCreate)]
    [Guid("AD5A0A89-982C-4313-99D2-558EE9730057")]
    [ComImport]
    public partial class KeypadManageClass : IKeypadManage, KeypadManage, IKeypadManageEvents_Event {
        /// <summary>
        /// SpecialName marks this as a property setter for BaseConnection, and the value is passed
        /// as a COM interface pointer; every coclass here declares the same setter at DispId 201.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        [DispId(201)]
        public virtual extern void let_BaseConnection([In] [MarshalAs(UnmanagedType.Interface)] BaseConnection Value);
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(202)]
        public virtual extern void RemoteOff([In] int KeyID);
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(203)]
        public virtual extern void GetConfig();
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(204)]
        public virtual extern void SetConfig([In] int KeyID, [In] int OffTime);
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(205)]
        public virtual extern void GetModelInfo();
        /// <summary>
        /// The BSTR the COM side returns is converted by the marshaler to a managed string;
        /// StopCommTest, at DispId 207, returns its result the same way.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.BStr)]
        [DispId(206)]
        public virtual extern string StartCommTest([In] int KeyID);
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(207)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string StopCommTest();
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(208)]
        public virtual extern void ShowKeyInfo([In] int KeyID, [In] int ShowMode);
        /// <summary>
        /// MatchCode is sent as a BSTR, and a null string marshals as a null BSTR.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(209)]
        public virtual extern void SetMatchCode([In] int KeyID, [In] [MarshalAs(UnmanagedType.BStr)] string MatchCode);
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(210)]
        public virtual extern void SetModelInfo([In] int KeyID, [In] int HModel, [In] int HVer, [In] int SVer, [In] [MarshalAs(UnmanagedType.BStr)] string HSerial);
        /// <summary>
        /// The nine arguments are matched by position under DispId 211, so reordering them here
        /// would change which value each COM parameter receives.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(211)]
        public virtual extern void SetMatchIDChannel([In] int KeyID, [In] [MarshalAs(UnmanagedType.BStr)] string BaseHSerial, [In] int ZoneMode, [In] int IDMin, [In] int IDMax, [In] [MarshalAs(UnmanagedType.BStr)] string HSerial, [In] int NewChannel, [In] int IDPlus, [In] int IDValue);
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(212)]
        public virtual extern void SetConfigMatchMode([In] int KeyID, [In] int OffTime, [In] int MatchMode);
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(213)]
        public virtual extern void GetStudentName([In] int KeyID);
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(214)]
        public virtual extern void SetStudentName([In] int KeyID, [In] [MarshalAs(UnmanagedType.BStr)] string StudentName);
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(215)]
        public virtual extern void GetStudentID([In] int KeyID);
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(216)]
        public virtual extern void SetStudentID([In] int KeyID, [In] [MarshalAs(UnmanagedType.BStr)] string StudentID);
        /// <summary>
        /// Takes a lower and an upper KeyID as two ints, where RemoteOff at DispId 202 takes a
        /// single KeyID.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(217)]
        public virtual extern void RemoteOffRange([In] int KeyIDMin, [In] int KeyIDMax);
    }
}
