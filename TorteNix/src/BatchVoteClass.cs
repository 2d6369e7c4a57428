/*
 * Wraps a COM component that takes a BaseConnection, sends item and random-item data to a BSTR
 * list of key IDs with a VARIANT buffer, ends downloads with StopDownload, and brackets a session
 * with BSTR-returning Start and Stop. This class has no rules download, and the runtime forwards
 * each call to the COM object that the class GUID names.
 */
namespace TorteNix
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [ComImport, ClassInterface((short) 0), ComSourceInterfaces("TorteNix.IBatchVoteEvents\0\0"), Guid("9C073C76-1CAD-4E20-BE1C-16CFAD8DA338"), TypeLibType((short) 2)]
    public partial class BatchVoteClass : IBatchVote, BatchVote, IBatchVoteEvents_Event
    {
        [DispId(0xc9), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void let_BaseConnection([In, MarshalAs(UnmanagedType.Interface)] BaseConnection Value);
        /// <summary>
        /// Its DispIds run from 0xd4 to 0xd8. StartDownloadItems here is 0xd4, while in the score
        /// class it is 0xd1, so each class keeps its own numbering.
        /// </summary>
        [return: MarshalAs(UnmanagedType.BStr)]
        [DispId(0xd4), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern string StartDownloadItems([In, MarshalAs(UnmanagedType.BStr)] string KeyIDs, [In, MarshalAs(UnmanagedType.Struct)] object DataBuf);
        [return: MarshalAs(UnmanagedType.BStr)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0xd5)]
        public virtual extern string StartDownloadRandomItems([In, MarshalAs(UnmanagedType.BStr)] string KeyIDs, [In, MarshalAs(UnmanagedType.Struct)] object DataBuf);
        /// <summary>
        /// StopDownload returns void, so only Start, Stop and the download methods yield a string.
        /// </summary>
        [DispId(0xd6), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void StopDownload();
        [return: MarshalAs(UnmanagedType.BStr)]
        [DispId(0xd7), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern string Start();
        [return: MarshalAs(UnmanagedType.BStr)]
        [DispId(0xd8), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern string Stop();
    }
}
