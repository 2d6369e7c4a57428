/*
 * Declares a COM-imported class with no managed method bodies. The runtime creates the COM object
 * named by the Guid and routes each call by the matching DispId, marshaling strings as BSTRs.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace rf21xAPILib
{
    /// <summary>
    /// ClassInterfaceType.None generates no automatic class interface, so callers reach these
    /// methods through the implemented interfaces.
    /// </summary>
    [TypeLibType(TypeLibTypeFlags.FCanCreate), ClassInterface(ClassInterfaceType.None), Guid("A91FCC60-4F81-41D2-B6D1-204470C82BF9")]
    [ComImport() ]
    public class CompRegClass : IComponentRegistrar, CompReg
    {
        /// <summary>
        /// DispIds 1 to 6 match those in IComponentRegistrar one for one.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(1)]
        public virtual extern void Attach([MarshalAs(UnmanagedType.BStr), In] string bstrPath);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(2)]
        public virtual extern void RegisterAll();
        [MethodImpl(MethodImplOptions.InternalCall), DispId(3)]
        public virtual extern void UnregisterAll();
        [MethodImpl(MethodImplOptions.InternalCall), DispId(4)]
        public virtual extern void GetComponents(out Array pbstrCLSIDs, out Array pbstrDescriptions);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(5)]
        public virtual extern void RegisterComponent([MarshalAs(UnmanagedType.BStr), In] string bstrCLSID);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(6)]
        public virtual extern void UnregisterComponent([MarshalAs(UnmanagedType.BStr), In] string bstrCLSID);
    }
}
