/*
 * Wraps a COM coclass that downloads data to the keypads listed in KeyIDs, and pairs that download
 * with a StopDownload that takes no arguments.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace TorteNix {

    [ComSourceInterfaces("TorteNix.IScoreRuleExplainEvents\0\0")]
    [ClassInterface(ClassInterfaceType.None)]
    [TypeLibType(TypeLibTypeFlags.FCanCreate)]
    [Guid("E9873D71-FCF5-4594-9DCA-46FFA62C133B")]
    [ComImport]
    public partial class ScoreRuleExplainClass : IScoreRuleExplain, ScoreRuleExplain, IScoreRuleExplainEvents_Event {
        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        [DispId(201)]
        public virtual extern void let_BaseConnection([In] [MarshalAs(UnmanagedType.Interface)] BaseConnection Value);
        /// <summary>
        /// DataBuf goes across as a VARIANT, and a null DataBuf becomes an empty VARIANT. The
        /// returned BSTR is converted to a managed string.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(202)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string StartDownload([In] [MarshalAs(UnmanagedType.BStr)] string KeyIDs, [In] [MarshalAs(UnmanagedType.Struct)] object DataBuf);
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(203)]
        public virtual extern void StopDownload();
    }
}
