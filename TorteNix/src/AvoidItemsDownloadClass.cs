/*
 * Exposes a COM download component to managed code, and the runtime forwards each extern call to
 * the COM object that the class GUID names. let_BaseConnection passes in a BaseConnection,
 * StartDownload and StopDownload begin and end a transfer, and events come through the source
 * interface named in ComSourceInterfaces.
 */
namespace TorteNix
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [ComImport, Guid("1DCB88BB-2C74-42B1-B121-8DB292E6EDDA"), ComSourceInterfaces("TorteNix.IAvoidItemsDownloadEvents\0\0"), ClassInterface((short) 0), TypeLibType((short) 2)]
    public partial class AvoidItemsDownloadClass : IAvoidItemsDownload, AvoidItemsDownload, IAvoidItemsDownloadEvents_Event
    {
        [DispId(0xc9), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void let_BaseConnection([In, MarshalAs(UnmanagedType.Interface)] BaseConnection Value);
        /// <summary>
        /// DataBuf is marshaled as a VARIANT, so the interop layer wraps the managed object before
        /// the call, and the returned BSTR comes back as a managed string.
        /// </summary>
        [return: MarshalAs(UnmanagedType.BStr)]
        [DispId(0xca), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern string StartDownload([In, MarshalAs(UnmanagedType.BStr)] string KeyIDs, [In, MarshalAs(UnmanagedType.Struct)] object DataBuf);
        [DispId(0xcb), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void StopDownload();
    }
}
