/*
 * Declares the COM registrar interface by its IID. FDual lets callers bind either through the
 * vtable in declared order or through IDispatch by DispId, so neither the order nor the ids may
 * change.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace rf21xAPILib
{
    [TypeLibType(TypeLibTypeFlags.FDispatchable | TypeLibTypeFlags.FDual), Guid("A817E7A2-43FA-11D0-9E44-00AA00B6770A"), ComImport()]
    public interface IComponentRegistrar
    {
        [MethodImpl(MethodImplOptions.InternalCall), DispId(1)]
        void Attach([MarshalAs(UnmanagedType.BStr), In] string bstrPath);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(2)]
        void RegisterAll();
        [MethodImpl(MethodImplOptions.InternalCall), DispId(3)]
        void UnregisterAll();
        /// <summary>
        /// Both arrays come back from the COM side through out parameters, so callers pass no
        /// storage in.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(4)]
        void GetComponents(out Array pbstrCLSIDs, out Array pbstrDescriptions);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(5)]
        void RegisterComponent([MarshalAs(UnmanagedType.BStr), In] string bstrCLSID);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(6)]
        void UnregisterComponent([MarshalAs(UnmanagedType.BStr), In] string bstrCLSID);
    }
}
