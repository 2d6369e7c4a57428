using System.Runtime.InteropServices;

namespace rf21xAPILib
{
    /// <summary>
    /// Coclass interface of rf21xAPISimpleClass: callers declare their variables with this type and
    /// create the object through rf21xAPISimpleClass.
    /// </summary>
    [ComImport, Guid("C249CEB9-020A-4D9A-879F-36D5923D8CF3"), CoClass(typeof(rf21xAPISimpleClass))]
    public interface rf21xAPISimple : Irf21xAPISimple, _Irf21xAPISimpleEvents_Event
    {
    }

    /// <summary>
    /// Source interface of rf21xAPISimpleClass. The type library declares no events on it.
    /// </summary>
    [ComImport, Guid("E85C467A-7329-46F7-9306-542733C0F0F2"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch), TypeLibType(TypeLibTypeFlags.FHidden)]
    public interface _Irf21xAPISimpleEvents
    {
    }

    /// <summary>
    /// Event interface that the runtime binds to _Irf21xAPISimpleEvents_EventProvider.
    /// </summary>
    [ComEventInterface(typeof(_Irf21xAPISimpleEvents), typeof(_Irf21xAPISimpleEvents_EventProvider)), TypeLibType(TypeLibTypeFlags.FHidden)]
    public interface _Irf21xAPISimpleEvents_Event
    {
    }

    /// <summary>
    /// Coclass interface of CompRegClass.
    /// </summary>
    [ComImport, Guid("A817E7A2-43FA-11D0-9E44-00AA00B6770A"), CoClass(typeof(CompRegClass))]
    public interface CompReg : IComponentRegistrar
    {
    }

    internal sealed partial class _Irf21xAPISimpleEvents_EventProvider
    {
        /// <summary>
        /// Unadvises every sink helper and releases the connection point (called by Dispose).
        /// </summary>
        private void Finalize()
        {
            lock (this)
            {
                if (m_ConnectionPoint == null) return;
                foreach (_Irf21xAPISimpleEvents_SinkHelper helper in m_aEventSinkHelpers)
                    m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                Marshal.ReleaseComObject(m_ConnectionPoint);
                m_ConnectionPoint = null;
                m_aEventSinkHelpers = null;
            }
        }
    }
}
