/*
 * Declares a hidden event-sink object for the events interface, with an int cookie field set to
 * zero on construction.
 */
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace rf21xAPILib
{
    [TypeLibType(TypeLibTypeFlags.FHidden), ClassInterface(ClassInterfaceType.None)]
    public sealed class _Irf21xAPISimpleEvents_SinkHelper : _Irf21xAPISimpleEvents
    {
        internal _Irf21xAPISimpleEvents_SinkHelper()
        {
            this.m_dwCookie = 0;
        }

        public int m_dwCookie;
    }
}
