/*
 * Wraps a COM coclass for downloading four kinds of data to keypads and for running a session
 * through Start and Stop. Each download method takes the target KeyIDs as one BSTR and the payload
 * as an object marshaled as a VARIANT, and returns a BSTR. One StopDownload with no arguments is
 * declared alongside the four download methods.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace TorteNix {

    [ComSourceInterfaces("TorteNix.IMultipleAssessEvents\0\0")]
    [ClassInterface(ClassInterfaceType.None)]
    [TypeLibType(TypeLibTypeFlags.FCanCreate)]
    [Guid("E861D411-F7F1-4F49-AE77-FC170D82767B")]
    [ComImport]
    public partial class MultipleAssessClass : IMultipleAssess, MultipleAssess, IMultipleAssessEvents_Event {
        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        [DispId(201)]
        public virtual extern void let_BaseConnection([In] [MarshalAs(UnmanagedType.Interface)] BaseConnection Value);
        /// <summary>
        /// MarshalAs Struct sends DataBuf as a VARIANT, so the object's runtime type decides what
        /// the COM side receives; for example, a managed byte array arrives as a SAFEARRAY inside
        /// the VARIANT.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.BStr)]
        [DispId(213)]
        public virtual extern string StartDownloadItemsName([In] [MarshalAs(UnmanagedType.BStr)] string KeyIDs, [In] [MarshalAs(UnmanagedType.Struct)] object DataBuf);
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.BStr)]
        [DispId(214)]
        public virtual extern string StartDownloadAssessRules([In] [MarshalAs(UnmanagedType.BStr)] string KeyIDs, [In] [MarshalAs(UnmanagedType.Struct)] object DataBuf);
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.BStr)]
        [DispId(215)]
        public virtual extern string StartDownloadEvaluationRules([In] [MarshalAs(UnmanagedType.BStr)] string KeyIDs, [In] [MarshalAs(UnmanagedType.Struct)] object DataBuf);
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(216)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string StartDownloadScoreRules([In] [MarshalAs(UnmanagedType.BStr)] string KeyIDs, [In] [MarshalAs(UnmanagedType.Struct)] object DataBuf);
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(217)]
        public virtual extern void StopDownload();
        /// <summary>
        /// DispIds jump from 201 to 213 and run through 219. Start and Stop each return a BSTR,
        /// while StopDownload returns nothing.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(218)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string Start();
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.BStr)]
        [DispId(219)]
        public virtual extern string Stop();
    }
}
