/*
 * Turns a COM source's DataDownload events into .NET delegate calls. The first add finds the
 * source's connection point through Init. Each add then advises that point with a new sink helper
 * carrying one handler, and keeps the helper and its cookie in a list. Remove unadvises the helper
 * whose delegate equals the given one; after the last helper it releases the connection point so a
 * later add runs Init again. All of these changes happen under a lock on the provider.
 */
using TorteNix;
using System;
using System.Collections;
using System.Runtime.InteropServices;
using System.Runtime.InteropServices.ComTypes;

namespace TorteNix {
    internal sealed partial class IFileDownloadEvents_EventProvider : IFileDownloadEvents_Event, IDisposable {
        IConnectionPointContainer m_ConnectionPointContainer;
        ArrayList m_aEventSinkHelpers;
        private IConnectionPoint m_ConnectionPoint;

        private void Init()
        {
            IConnectionPoint pConnectionPoint = null;
            Guid tmp_guid = new Guid(new byte[] {
                0x1, 0xf5, 0x6b, 0x2d, 0xe5, 0xd, 0x73, 0x41, 0xa5, 0x66, 0x1a, 0x57, 0x44, 0xf9, 0xe2, 0xa9});
            m_ConnectionPointContainer.FindConnectionPoint(ref tmp_guid, out pConnectionPoint);
            m_ConnectionPoint = pConnectionPoint;
            m_aEventSinkHelpers = new ArrayList();
        }

        public void add_DataDownload(IFileDownloadEvents_DataDownloadEventHandler h) {
            lock(this) 
            {
                // The connection point is null both before the first add and after the last
                // remove, so the lookup runs again in either case.
                if (m_ConnectionPoint == null) Init();
                IFileDownloadEvents_SinkHelper helper = new IFileDownloadEvents_SinkHelper();
                int cookie = 0;
                m_ConnectionPoint.Advise((object) helper, out cookie);
                helper.m_dwCookie = cookie;
                helper.m_DataDownloadDelegate = h;
                m_aEventSinkHelpers.Add((object)helper);
            }
        }

        public void remove_DataDownload(IFileDownloadEvents_DataDownloadEventHandler h) {
            lock(this) 
            {
                if (m_aEventSinkHelpers != null)            
                {
                    int cnt = m_aEventSinkHelpers.Count;
                    for(int i = 0; i < cnt; i++)
                    {
                        IFileDownloadEvents_SinkHelper helper = (IFileDownloadEvents_SinkHelper) m_aEventSinkHelpers[i];
                        if (helper.m_DataDownloadDelegate != null && ((helper.m_DataDownloadDelegate.Equals(h))))
                        {
                            m_aEventSinkHelpers.RemoveAt(i);
                            m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                            // cnt is the count before RemoveAt, so 1 means the list is now empty.
                            // For example, after two adds the first remove keeps the connection
                            // point and the second releases it.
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
        
		public IFileDownloadEvents_EventProvider(object pContainer)
        {
            m_ConnectionPointContainer = (IConnectionPointContainer)pContainer;
        }
        
        public void Dispose()
        {
            Finalize();
            GC.SuppressFinalize(this);
        }
    }
}
