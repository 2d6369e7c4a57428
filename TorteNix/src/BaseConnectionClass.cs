/*
 * Wraps a COM connection object whose instances are handed to the let_BaseConnection methods of
 * the other components. Open sends an integer mode and a BSTR string of base IDs, Close takes
 * nothing, and the runtime forwards both to the COM object.
 */
namespace TorteNix
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [ComImport, ClassInterface((short) 0), ComSourceInterfaces("TorteNix.IBaseConnectionEvents\0\0"), Guid("E7F92645-9420-45AD-B070-291CB6016EA7"), TypeLibType((short) 2)]
    public partial class BaseConnectionClass : IBaseConnection, BaseConnection, IBaseConnectionEvents_Event
    {
        [DispId(0xc9), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void Open([In] int Mode, [In, MarshalAs(UnmanagedType.BStr)] string BaseIDs);
        [DispId(0xca), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void Close();
    }
}
