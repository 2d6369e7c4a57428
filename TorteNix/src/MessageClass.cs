/*
 * Wraps a COM coclass with a BaseConnection setter and a Start that takes KeyIDs and Text as BSTRs
 * and returns a BSTR. It also has a parameterless Stop, and its events come from the interface
 * named in ComSourceInterfaces.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace TorteNix {

    [ComSourceInterfaces("TorteNix.IMessageEvents\0\0")]
    [ClassInterface(ClassInterfaceType.None)]
    [TypeLibType(TypeLibTypeFlags.FCanCreate)]
    [Guid("A3B9ABCA-D6F4-4371-9A9B-326397194CDA")]
    [ComImport()]
    public partial class MessageClass : IMessage, Message, IMessageEvents_Event {
        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        [DispId(201)]
        public virtual extern void let_BaseConnection([In] [MarshalAs(UnmanagedType.Interface)] BaseConnection Value);
        /// <summary>
        /// KeyIDs is a single string rather than an array of ints.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(202)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string Start([In] [MarshalAs(UnmanagedType.BStr)] string KeyIDs, [In] [MarshalAs(UnmanagedType.BStr)] string Text);
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(203)]
        public virtual extern void Stop();
    }
}
