/*
 * Connects a COM source's single DataDownload callback to .NET handlers. The event provider finds
 * the connection point on the first add, advises one IScoreRuleExplainEvents_SinkHelper per
 * handler and tracks the sinks with their cookies. Remove unadvises the first sink with an equal
 * handler and releases the point with the last one, and Dispose unadvises the rest.
 */
namespace TorteNix
{
    using System;
    using System.Collections;
    using System.Runtime.InteropServices;
    using System.Runtime.InteropServices.ComTypes;

    /// <summary>
    /// Sink passed to Advise; its DataDownload forwards style, result and message unchanged, or
    /// does nothing while the slot is null.
    /// </summary>
    [TypeLibType(TypeLibTypeFlags.FHidden)]
    [ClassInterface(ClassInterfaceType.None)]
    public sealed class IScoreRuleExplainEvents_SinkHelper : IScoreRuleExplainEvents
    {
        public IScoreRuleExplainEvents_DataDownloadEventHandler m_DataDownloadDelegate;
        /// <summary>
        /// Cookie from Advise, used by remove and Dispose to unadvise this sink.
        /// </summary>
        public int m_dwCookie;

        public void DataDownload(int nStyle, int nResult, string bsMessage)
        {
            if (m_DataDownloadDelegate != null)
            {
                m_DataDownloadDelegate(nStyle, nResult, bsMessage);
                return;
            }
        }

        internal IScoreRuleExplainEvents_SinkHelper()
        {
            m_dwCookie = 0;
            m_DataDownloadDelegate = null;
        }
    }

    sealed class IScoreRuleExplainEvents_EventProvider : IScoreRuleExplainEvents_Event, IDisposable
    {
        private IConnectionPointContainer m_ConnectionPointContainer;
        private ArrayList m_aEventSinkHelpers;
        private IConnectionPoint m_ConnectionPoint;
        /// <summary>
        /// Runs from add only while not connected; the byte array is the outgoing interface ID
        /// given to FindConnectionPoint.
        /// </summary>
        private void Init()
        {
            IConnectionPoint pCP = null;
            Guid tmp_guid = new Guid(new byte[]{
                0x0D, 0x88, 0xCC, 0x59, 0x26, 0x64, 0x92, 0x46,
                0x96, 0x60, 0x58, 0xA9, 0x50, 0x26, 0xCC, 0x26
            });

            m_ConnectionPointContainer.FindConnectionPoint(ref tmp_guid, out pCP);

            m_ConnectionPoint = pCP;

            m_aEventSinkHelpers = new ArrayList();
            return;
        }
        /// <summary>
        /// A handler added twice gets two sinks and runs twice per callback; each remove drops one
        /// sink, matching with Delegate.Equals.
        /// </summary>
        public event IScoreRuleExplainEvents_DataDownloadEventHandler DataDownload
        {
            add
            {
                lock (this)
                {
                    if (m_ConnectionPoint == null) Init();
                    IScoreRuleExplainEvents_SinkHelper tmp_sink = new IScoreRuleExplainEvents_SinkHelper();
                    int cookie = 0;
                    m_ConnectionPoint.Advise(tmp_sink, out cookie);
                    tmp_sink.m_dwCookie = cookie;
                    tmp_sink.m_DataDownloadDelegate = value;
                    m_aEventSinkHelpers.Add(tmp_sink);
                    return;
                }
            }
            remove
            {
                lock (this)
                {
                    if (m_aEventSinkHelpers == null) return;
                    // With only one event, the count before removal is the number of DataDownload
                    // subscriptions. A count of 1 releases the point and nulls both fields, so a
                    // later add calls Init again.
                    int sinkCount = m_aEventSinkHelpers.Count;
                    for (int index = 0; index < sinkCount; index++)
                    {
                        IScoreRuleExplainEvents_SinkHelper tmp_sinkHelper = (IScoreRuleExplainEvents_SinkHelper)m_aEventSinkHelpers[index];
                        if (tmp_sinkHelper.m_DataDownloadDelegate != null && tmp_sinkHelper.m_DataDownloadDelegate.Equals(value))
                        {
                            m_aEventSinkHelpers.RemoveAt(index);
                            m_ConnectionPoint.Unadvise(tmp_sinkHelper.m_dwCookie);
                            if (sinkCount == 1)
                            {
                                Marshal.ReleaseComObject(m_ConnectionPoint);
                                m_ConnectionPoint = null;
                                m_aEventSinkHelpers = null;
                            }
                            break;
                        }
                    }
                    return;
                }
            }
        }
        public IScoreRuleExplainEvents_EventProvider(System.Object obj)
        {
            // Only stores the source; the cast throws InvalidCastException if obj is not an
            // IConnectionPointContainer.
            m_ConnectionPointContainer = (IConnectionPointContainer)obj;
            return;
        }

        /// <summary>
        /// Unadvises each remaining sink by cookie, releases the point and nulls the fields; when
        /// nothing is subscribed, only SuppressFinalize runs.
        /// </summary>
        public void Dispose()
        {
            lock (this)
            {
                if (m_ConnectionPoint != null)
                {
                    foreach (IScoreRuleExplainEvents_SinkHelper tmp_sinkHelper in m_aEventSinkHelpers)
                    {
                        m_ConnectionPoint.Unadvise(tmp_sinkHelper.m_dwCookie);
                    }
                    Marshal.ReleaseComObject(m_ConnectionPoint);
                    m_ConnectionPoint = null;
                    m_aEventSinkHelpers = null;
                }
            }
            GC.SuppressFinalize(this);
        }
    }
}
