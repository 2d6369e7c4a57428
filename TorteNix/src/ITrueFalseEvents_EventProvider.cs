/*
 * Turns a COM source's KeyStatus and KeyStatusSN events into .NET delegate calls through one
 * lazily found connection point that both kinds share. Each add advises the point with a new sink
 * helper holding its one handler and keeps that helper in a list. Each remove unadvises the first
 * helper whose field for that kind equals the handler. When the removed helper was the only one in
 * the list, the point is released and both fields are cleared, so a later add runs Init again. All
 * changes happen under a lock on the provider.
 */
using TorteNix;
using System;
using System.Collections;
using System.Runtime.InteropServices;
using System.Runtime.InteropServices.ComTypes;

namespace TorteNix {
    internal sealed partial class ITrueFalseEvents_EventProvider : ITrueFalseEvents_Event, IDisposable {
        IConnectionPointContainer m_ConnectionPointContainer;
        ArrayList m_aEventSinkHelpers;
        private IConnectionPoint m_ConnectionPoint;

        private void Init()
        {
            IConnectionPoint pConnectionPoint = null;
            Guid tmp_guid = new Guid(new byte[] {
                0x9, 0x58, 0xe7, 0x55, 0x2e, 0xee, 0x3e, 0x44, 0xbc, 0x60, 0x77, 0x29, 0x99, 0xd6, 0x64, 0x9});
            // If this throws, no field is assigned and the next add retries the lookup.
            m_ConnectionPointContainer.FindConnectionPoint(ref tmp_guid, out pConnectionPoint);
            m_ConnectionPoint = pConnectionPoint;
            m_aEventSinkHelpers = new ArrayList();
        }

        /// <summary>
        /// Two adds of the same handler advise twice and need two removes.
        /// </summary>
        public void add_KeyStatus(ITrueFalseEvents_KeyStatusEventHandler h) {
            lock(this) 
            {
                if (m_ConnectionPoint == null) Init();
                ITrueFalseEvents_SinkHelper helper = new ITrueFalseEvents_SinkHelper();
                int cookie = 0;
                m_ConnectionPoint.Advise((object) helper, out cookie);
                // The cookie is stored on the helper because Unadvise in remove needs it.
                helper.m_dwCookie = cookie;
                helper.m_KeyStatusDelegate = h;
                m_aEventSinkHelpers.Add((object)helper);
            }
        }

        public void remove_KeyStatus(ITrueFalseEvents_KeyStatusEventHandler h) {
            lock(this) 
            {
                if (m_aEventSinkHelpers != null)            
                {
                    int cnt = m_aEventSinkHelpers.Count;
                    for(int i = 0; i < cnt; i++)
                    {
                        ITrueFalseEvents_SinkHelper helper = (ITrueFalseEvents_SinkHelper) m_aEventSinkHelpers[i];
                        // A KeyStatusSN helper has a null key-status delegate, so only KeyStatus
                        // helpers can match here.
                        if (helper.m_KeyStatusDelegate != null && ((helper.m_KeyStatusDelegate.Equals(h))))
                        {
                            m_aEventSinkHelpers.RemoveAt(i);
                            m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                            // Example: with one KeyStatus and one KeyStatusSN helper, removing
                            // either gives cnt 2, so the connection point stays until the second
                            // remove sees cnt 1.
                            if (cnt == 1) 
                            {
                                Marshal.ReleaseComObject((object)m_ConnectionPoint);
                                m_ConnectionPoint = null;
                                m_aEventSinkHelpers = null;
                            }
                            break;
                        }
                    }
                }
            }
        }
        /// <summary>
        /// Shares the connection point and list with add_KeyStatus; only the delegate field it
        /// fills differs.
        /// </summary>
        public void add_KeyStatusSN(ITrueFalseEvents_KeyStatusSNEventHandler h) {
            lock(this) 
            {
                if (m_ConnectionPoint == null) Init();
                ITrueFalseEvents_SinkHelper helper = new ITrueFalseEvents_SinkHelper();
                int cookie = 0;
                m_ConnectionPoint.Advise((object) helper, out cookie);
                helper.m_dwCookie = cookie;
                helper.m_KeyStatusSNDelegate = h;
                m_aEventSinkHelpers.Add((object)helper);
            }
        }

        public void remove_KeyStatusSN(ITrueFalseEvents_KeyStatusSNEventHandler h) {
            lock(this) 
            {
                if (m_aEventSinkHelpers != null)            
                {
                    int cnt = m_aEventSinkHelpers.Count;
                    for(int i = 0; i < cnt; i++)
                    {
                        ITrueFalseEvents_SinkHelper helper = (ITrueFalseEvents_SinkHelper) m_aEventSinkHelpers[i];
                        if (helper.m_KeyStatusSNDelegate != null && ((helper.m_KeyStatusSNDelegate.Equals(h))))
                        {
                            m_aEventSinkHelpers.RemoveAt(i);
                            m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                            if (cnt == 1) 
                            {
                                Marshal.ReleaseComObject((object)m_ConnectionPoint);
                                m_ConnectionPoint = null;
                                m_aEventSinkHelpers = null;
                            }
                            break;
                        }
                    }
                }
            }
        }
        
		/// <summary>
		/// Only casts and stores the container; the cast throws InvalidCastException if the object
		/// lacks IConnectionPointContainer.
		/// </summary>
		public ITrueFalseEvents_EventProvider(object pContainer)
        {
            m_ConnectionPointContainer = (IConnectionPointContainer)pContainer;
        }
        
        /// <summary>
        /// Runs Finalize directly, then suppresses the finalizer so the collector does not repeat
        /// that cleanup.
        /// </summary>
        public void Dispose()
        {
            Finalize();
            GC.SuppressFinalize(this);
        }
    }
}
