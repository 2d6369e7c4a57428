/*
 * Wraps a COM coclass whose only declared method is the BaseConnection setter at DispId 201,
 * together with the event interface named in ComSourceInterfaces that the class implements.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace TorteNix {

    [ComSourceInterfaces("TorteNix.IRequestEvents\0\0")]
    [ClassInterface(ClassInterfaceType.None)]
    [TypeLibType(TypeLibTypeFlags.FCanCreate)]
    [Guid("9CFED6A6-0397-4AB6-B9E4-D788A80C061F")]
    [ComImport]
    public partial class RequestClass : IRequest, Request, IRequestEvents_Event {
        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        [DispId(201)]
        public virtual extern void let_BaseConnection([In] [MarshalAs(UnmanagedType.Interface)] BaseConnection Value);
    }
}
