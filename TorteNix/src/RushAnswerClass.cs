/*
 * Wraps a COM coclass with a BaseConnection setter and a Start and Stop pair that each return a
 * BSTR.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace TorteNix {

    [ComSourceInterfaces("TorteNix.IRushAnswerEvents\0\0")]
    [ClassInterface(ClassInterfaceType.None)]
    [TypeLibType(TypeLibTypeFlags.FCanCreate)]
    [Guid("600AE08E-1704-4D35-883D-81B217789830")]
    [ComImport]
    public partial class RushAnswerClass : IRushAnswer, RushAnswer, IRushAnswerEvents_Event {
        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        [DispId(201)]
        public virtual extern void let_BaseConnection([In] [MarshalAs(UnmanagedType.Interface)] BaseConnection Value);
        /// <summary>
        /// Start uses DispId 203, not 202, because the dispatch number, not the method's position
        /// in this class, selects the COM method that is called.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.BStr)]
        [DispId(203)]
        public virtual extern string Start();
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(204)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string Stop();
    }
}
