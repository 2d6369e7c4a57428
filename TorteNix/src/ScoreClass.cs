/*
 * Wraps a COM coclass with a BaseConnection setter and with Start and Stop calls that return
 * BSTRs. It also declares two per-key calls that each take a single KeyID.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace TorteNix {

    [ComSourceInterfaces("TorteNix.IScoreEvents\0\0")]
    [ClassInterface(ClassInterfaceType.None)]
    [TypeLibType(TypeLibTypeFlags.FCanCreate)]
    [Guid("03F0D2EC-462A-4243-9098-F7A4E2D8299C")]
    [ComImport]
    public partial class ScoreClass : IScore, Score, IScoreEvents_Event {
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
        /// TotalScore crosses as a BSTR, so the score is passed as text.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(212)]
        public virtual extern void ShowResult([In] int KeyID, [In] [MarshalAs(UnmanagedType.BStr)] string TotalScore);
        /// <summary>
        /// Takes only a KeyID and no range or list form is declared, so clearing several keys takes
        /// one call per key.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(216)]
        public virtual extern void CleanRecord([In] int KeyID);
    }
}
