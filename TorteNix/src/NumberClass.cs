/*
 * Wraps a COM coclass with a BaseConnection setter, a Start and a Stop that each return a BSTR,
 * and a ShowResult call for a single key.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace TorteNix {

    [ComSourceInterfaces("TorteNix.INumberEvents\0\0")]
    [ClassInterface(ClassInterfaceType.None)]
    [TypeLibType(TypeLibTypeFlags.FCanCreate)]
    [Guid("C9777C87-6480-4C2A-BAD7-CF3A3B9B643A")]
    [ComImport]
    public partial class NumberClass : INumber, Number, INumberEvents_Event {
        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        [DispId(201)]
        public virtual extern void let_BaseConnection([In] [MarshalAs(UnmanagedType.Interface)] BaseConnection Value);
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(202)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string Start();
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(203)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string Stop();
        /// <summary>
        /// TotalScore is passed as a string rather than a number, so the caller formats the score
        /// before the BSTR is built. ShowResult uses DispId 213 here, while ScoreClass declares a
        /// method of the same shape at 212.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(213)]
        public virtual extern void ShowResult([In] int KeyID, [In] [MarshalAs(UnmanagedType.BStr)] string TotalScore);
    }
}
