/*
 * Wraps a COM coclass with a BaseConnection setter and a Start and Stop pair at DispIds 202 and
 * 203, each returning a BSTR that is converted to a managed string.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace TorteNix {

    [ComSourceInterfaces("TorteNix.ISequenceEvents\0\0")]
    [ClassInterface(ClassInterfaceType.None)]
    [TypeLibType(TypeLibTypeFlags.FCanCreate)]
    [Guid("0AE995DA-A7BE-47E1-ADF1-D75249CF7311")]
    [ComImport]
    public partial class SequenceClass : ISequence, Sequence, ISequenceEvents_Event {
        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        [DispId(201)]
        public virtual extern void let_BaseConnection([In] [MarshalAs(UnmanagedType.Interface)] BaseConnection Value);
        /// <summary>
        /// Start takes no arguments, so no key list or payload is passed with this call.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(202)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string Start();
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(203)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string Stop();
    }
}
