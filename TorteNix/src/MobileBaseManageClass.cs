/*
 * Wraps a COM coclass whose only calls are the BaseConnection setter and SetEnabled, both
 * dispatched by DispId.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace TorteNix {

    [ComSourceInterfaces("TorteNix.IMobileBaseManageEvents\0\0")]
    [ClassInterface(ClassInterfaceType.None)]
    [TypeLibType(TypeLibTypeFlags.FCanCreate)]
    [Guid("43BE7D8F-85BF-4E5F-8D46-F53AFC87FD57")]
    [ComImport]
    public partial class MobileBaseManageClass : IMobileBaseManage, MobileBaseManage, IMobileBaseManageEvents_Event {
        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        [DispId(201)]
        public virtual extern void let_BaseConnection([In] [MarshalAs(UnmanagedType.Interface)] BaseConnection Value);
        /// <summary>
        /// With no MarshalAs on it, the bool uses the COM interop default of VARIANT_BOOL, so true
        /// crosses as -1 and false as 0.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(202)]
        public virtual extern void SetEnabled([In] int MobileBaseID, [In] bool EnabledMobileBase);
    }
}
