/*
 * Wraps a COM component with the same shape as the batch evaluation wrapper: a BaseConnection
 * setter, item, random-item and rule downloads keyed by a BSTR list of key IDs with a VARIANT
 * buffer, StopDownload, and BSTR-returning Start and Stop. The runtime forwards every extern call
 * to the COM object named by the class GUID.
 */
namespace TorteNix
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [ComImport, Guid("0E1AD282-95E5-408C-A492-1FE248480B9D"), TypeLibType((short) 2), ComSourceInterfaces("TorteNix.IBatchScoreEvents\0\0"), ClassInterface((short) 0)]
    public partial class BatchScoreClass : IBatchScore, BatchScore, IBatchScoreEvents_Event
    {
        [DispId(0xc9), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void let_BaseConnection([In, MarshalAs(UnmanagedType.Interface)] BaseConnection Value);
        /// <summary>
        /// Here the DispIds run contiguously from 0xd1 to 0xd6. StartDownloadRules sits before
        /// StopDownload, unlike in the evaluation class, so the IDs are not shared between classes.
        /// </summary>
        [return: MarshalAs(UnmanagedType.BStr)]
        [DispId(0xd1), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern string StartDownloadItems([In, MarshalAs(UnmanagedType.BStr)] string KeyIDs, [In, MarshalAs(UnmanagedType.Struct)] object DataBuf);
        [return: MarshalAs(UnmanagedType.BStr)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0xd2)]
        public virtual extern string StartDownloadRandomItems([In, MarshalAs(UnmanagedType.BStr)] string KeyIDs, [In, MarshalAs(UnmanagedType.Struct)] object DataBuf);
        /// <summary>
        /// This has the same signature as the other two download methods, and the string each
        /// returns is passed back unchanged as a managed string.
        /// </summary>
        [return: MarshalAs(UnmanagedType.BStr)]
        [DispId(0xd3), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern string StartDownloadRules([In, MarshalAs(UnmanagedType.BStr)] string KeyIDs, [In, MarshalAs(UnmanagedType.Struct)] object DataBuf);
        [DispId(0xd4), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void StopDownload();
        /// <summary>
        /// Start and Stop return BSTRs, and these map to null strings when the component returns a
        /// null BSTR.
        /// </summary>
        [return: MarshalAs(UnmanagedType.BStr)]
        [DispId(0xd5), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern string Start();
        [return: MarshalAs(UnmanagedType.BStr)]
        [DispId(0xd6), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern string Stop();
    }
}
