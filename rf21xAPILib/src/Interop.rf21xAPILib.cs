/*
 * Links a COM object's events to .NET handlers through its connection point. The constructor only
 * casts the object, Init must run before the connection point or sink list is used, and Dispose
 * runs Finalize directly.
 */
using System;
using System.Runtime.InteropServices.ComTypes;

namespace rf21xAPILib
{
    internal sealed partial class _Irf21xAPISimpleEvents_EventProvider : _Irf21xAPISimpleEvents_Event, IDisposable
    {
        private void Init()
        {
            IConnectionPoint tempConnectionPoint = null;
            Guid tempGuid = new Guid(new byte[] { 0x7A, 0x46, 0x5C, 0xE8, 0x29, 0x73, 0xF7, 0x46,
                                                  0x93, 0x06, 0x54, 0x27, 0x33, 0xC0, 0xF0, 0xF2 });
            // Looks up the connection point matching the fixed interface identifier built above.
            m_ConnectionPointContainer.FindConnectionPoint(ref tempGuid, out tempConnectionPoint);
            m_ConnectionPoint = tempConnectionPoint;
            m_aEventSinkHelpers = new System.Collections.ArrayList();
        }

        public _Irf21xAPISimpleEvents_EventProvider(Object RCW)
        {
            // The cast throws InvalidCastException if the object does not implement
            // IConnectionPointContainer.
            m_ConnectionPointContainer = (IConnectionPointContainer)RCW;
        }

        public void Dispose()
        {
            Finalize();
            // Keeps the garbage collector from calling Finalize again after Dispose has already
            // run it.
            System.GC.SuppressFinalize(this);
        }

        private IConnectionPointContainer m_ConnectionPointContainer;
        private System.Collections.ArrayList m_aEventSinkHelpers;
        private IConnectionPoint m_ConnectionPoint;
    }
}
