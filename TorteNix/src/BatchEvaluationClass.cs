/*
 * Wraps a COM component whose runtime-forwarded methods take a BaseConnection, send item,
 * random-item and rule data to a BSTR list of key IDs, and bracket a session with Start and Stop.
 * Each download method pairs KeyIDs with a VARIANT DataBuf and returns a BSTR. StopDownload
 * returns nothing.
 */
namespace TorteNix
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [ComImport, Guid("C20303BA-6779-494B-B2A6-FC567EE1571E"), TypeLibType((short) 2), ComSourceInterfaces("TorteNix.IBatchEvaluationEvents\0\0"), ClassInterface((short) 0)]
    public partial class BatchEvaluationClass : IBatchEvaluation, BatchEvaluation, IBatchEvaluationEvents_Event
    {
        [DispId(0xc9), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void let_BaseConnection([In, MarshalAs(UnmanagedType.Interface)] BaseConnection Value);
        /// <summary>
        /// The DispIds jump from 0xc9 to 0xd3, and StartDownloadRules comes last at 0xd8. The
        /// numbers have to match what the component assigns, not the order of declaration.
        /// </summary>
        [return: MarshalAs(UnmanagedType.BStr)]
        [DispId(0xd3), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern string StartDownloadItems([In, MarshalAs(UnmanagedType.BStr)] string KeyIDs, [In, MarshalAs(UnmanagedType.Struct)] object DataBuf);
        /// <summary>
        /// It takes the same parameters as StartDownloadItems: the key IDs as one BSTR, and DataBuf
        /// wrapped into a VARIANT by the interop marshaler before the call.
        /// </summary>
        [return: MarshalAs(UnmanagedType.BStr)]
        [DispId(0xd4), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern string StartDownloadRandomItems([In, MarshalAs(UnmanagedType.BStr)] string KeyIDs, [In, MarshalAs(UnmanagedType.Struct)] object DataBuf);
        [DispId(0xd5), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void StopDownload();
        /// <summary>
        /// Start and Stop take no arguments. Each returns a BSTR, which becomes null when the
        /// component hands back a null BSTR.
        /// </summary>
        [return: MarshalAs(UnmanagedType.BStr)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0xd6)]
        public virtual extern string Start();
        [return: MarshalAs(UnmanagedType.BStr)]
        [DispId(0xd7), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern string Stop();
        /// <summary>
        /// DataBuf is typed object, so the compiler does not check what is passed, and any mismatch
        /// only shows up at the COM side.
        /// </summary>
        [return: MarshalAs(UnmanagedType.BStr)]
        [DispId(0xd8), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern string StartDownloadRules([In, MarshalAs(UnmanagedType.BStr)] string KeyIDs, [In, MarshalAs(UnmanagedType.Struct)] object DataBuf);
    }
}
