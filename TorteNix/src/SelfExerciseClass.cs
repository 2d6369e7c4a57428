/*
 * Wraps a COM coclass that downloads an exercise to keypads, with a BaseConnection setter and a
 * StopDownload that takes no arguments.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace TorteNix {

    [ComSourceInterfaces("TorteNix.ISelfExerciseEvents\0\0")]
    [ClassInterface(ClassInterfaceType.None)]
    [TypeLibType(TypeLibTypeFlags.FCanCreate)]
    [Guid("144A869E-CABA-43F7-B08C-B03536D3F678")]
    [ComImport]
    public partial class SelfExerciseClass : ISelfExercise, SelfExercise, ISelfExerciseEvents_Event {
        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        [DispId(201)]
        public virtual extern void let_BaseConnection([In] [MarshalAs(UnmanagedType.Interface)] BaseConnection Value);
        /// <summary>
        /// Unlike the other StartDownload calls, this one places ExerciseID and ExerciseName
        /// between KeyIDs and DataBuf, and the COM side reads them in that position.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.BStr)]
        [DispId(202)]
        public virtual extern string StartDownload([In] [MarshalAs(UnmanagedType.BStr)] string KeyIDs, [In] int ExerciseID, [In] [MarshalAs(UnmanagedType.BStr)] string ExerciseName, [In] [MarshalAs(UnmanagedType.Struct)] object DataBuf);
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(203)]
        public virtual extern void StopDownload();
    }
}
