/*
 * Delivers score events from a COM source to .NET handlers. IScoreEvents_EventProvider finds the
 * source's connection point when the first handler is added. It then advises one new
 * IScoreEvents_SinkHelper per added handler and keeps it, with its cookie, in a list shared by the
 * four events. When the source calls a sink, the sink forwards the arguments to the single slot
 * add filled; remove unadvises the first sink whose slot equals the handler, and the connection
 * point is released when the last sink goes. Dispose unadvises every remaining sink and releases
 * the point.
 */
namespace TorteNix
{
    using System;
    using System.Collections;
    using System.Runtime.InteropServices;
    using System.Runtime.InteropServices.ComTypes;

    /// <summary>
    /// One instance per added handler; add fills one slot, so only the method for that event
    /// forwards anything.
    /// </summary>
    [TypeLibType(TypeLibTypeFlags.FHidden)]
    [ClassInterface(ClassInterfaceType.None)]
    public sealed class IScoreEvents_SinkHelper : IScoreEvents
    {
        /// <summary>
        /// A null slot makes the matching callback return with no effect.
        /// </summary>
        public IScoreEvents_KeyStatusEventHandler m_KeyStatusDelegate;
        public IScoreEvents_KeyCleanRecordEventHandler m_KeyCleanRecordDelegate;
        public IScoreEvents_KeyBatchStatusEventHandler m_KeyBatchStatusDelegate;
        public IScoreEvents_KeyStatusSNEventHandler m_KeyStatusSNDelegate;
        /// <summary>
        /// Cookie from Advise for this sink, stored after Advise returns and given to Unadvise on
        /// remove or Dispose.
        /// </summary>
        public int m_dwCookie;

        /// <summary>
        /// Forwards the key ID string, class, power charge string and score as received; no parsing
        /// or range checks happen here.
        /// </summary>
        public void KeyStatus(string bsKeyID, int nClass, string bsPowerCharge, double dbScore)
        {
            if (m_KeyStatusDelegate != null)
            {
                m_KeyStatusDelegate(bsKeyID, nClass, bsPowerCharge, dbScore);
                return;
            }
        }

        /// <summary>
        /// nResult is passed through without interpretation.
        /// </summary>
        public void KeyCleanRecord(int nKeyID, int nResult)
        {
            if (m_KeyCleanRecordDelegate != null)
            {
                m_KeyCleanRecordDelegate(nKeyID, nResult);
                return;
            }
        }

        public void KeyBatchStatus(string bsKeyID, int nClass, int nStatus, string bsPowerCharge)
        {
            if (m_KeyBatchStatusDelegate != null)
            {
                m_KeyBatchStatusDelegate(bsKeyID, nClass, nStatus, bsPowerCharge);
                return;
            }
        }

        public void KeyStatusSN(string bsSerialNumber, string bsKeyNumber, string bsPowerCharge, double pScore)
        {
            if (m_KeyStatusSNDelegate != null)
            {
                m_KeyStatusSNDelegate(bsSerialNumber, bsKeyNumber, bsPowerCharge, pScore);
                return;
            }
        }

        /// <summary>
        /// Slots start null and the cookie 0 until the provider's add sets them.
        /// </summary>
        internal IScoreEvents_SinkHelper()
        {
            m_dwCookie = 0;
            m_KeyStatusDelegate = null;
            m_KeyCleanRecordDelegate = null;
            m_KeyBatchStatusDelegate = null;
            m_KeyStatusSNDelegate = null;
        }
    }

    /// <summary>
    /// KeyStatus, KeyCleanRecord, KeyBatchStatus and KeyStatusSN share one connection point and one
    /// sink list; lock(this) in every accessor and in Dispose keeps these two fields changing
    /// together, both null or both set.
    /// </summary>
    sealed class IScoreEvents_EventProvider : IScoreEvents_Event, IDisposable
    {
        private IConnectionPointContainer m_ConnectionPointContainer;
        /// <summary>
        /// Null before the first add, after the last removal and after Dispose.
        /// </summary>
        private ArrayList m_aEventSinkHelpers;
        private IConnectionPoint m_ConnectionPoint;
        /// <summary>
        /// Called from add only while m_ConnectionPoint is null; asks the container for the score
        /// event interface's point and starts an empty list. If the lookup throws, both fields stay
        /// null and the next add retries.
        /// </summary>
        private void Init()
        {
            IConnectionPoint pCP = null;
            // Interface ID of the outgoing event interface passed to FindConnectionPoint.
            Guid tmp_guid = new Guid(new byte[]{
                0x50, 0x1B, 0x6A, 0x41, 0x0B, 0x8F, 0x1D, 0x45,
                0xA8, 0x39, 0xC6, 0x1C, 0x66, 0xF0, 0xEE, 0xF6
            });

            m_ConnectionPointContainer.FindConnectionPoint(ref tmp_guid, out pCP);

            m_ConnectionPoint = pCP;

            m_aEventSinkHelpers = new ArrayList();
            return;
        }
        /// <summary>
        /// Each add advises a fresh sink, so one handler added twice yields two sinks that each
        /// invoke it per callback.
        /// </summary>
        public event IScoreEvents_KeyStatusEventHandler KeyStatus
        {
            add
            {
                lock (this)
                {
                    if (m_ConnectionPoint == null) Init();
                    IScoreEvents_SinkHelper tmp_sink = new IScoreEvents_SinkHelper();
                    int cookie = 0;
                    // Advise comes before the cookie and delegate are stored; if it throws,
                    // nothing is added to the list.
                    m_ConnectionPoint.Advise(tmp_sink, out cookie);
                    tmp_sink.m_dwCookie = cookie;
                    tmp_sink.m_KeyStatusDelegate = value;
                    m_aEventSinkHelpers.Add(tmp_sink);
                    return;
                }
            }
            // Compares only the KeyStatus slot with Delegate.Equals and removes at most the first
            // match; a handler that is not found leaves the state unchanged.
            remove
            {
                lock (this)
                {
                    if (m_aEventSinkHelpers == null) return;
                    // Counted before removal over the sinks of all four events, so 1 means this is
                    // the provider's final sink. Example: one KeyStatus and one KeyCleanRecord
                    // handler give 2, so removing the KeyStatus one keeps the connection for the
                    // other.
                    int sinkCount = m_aEventSinkHelpers.Count;
                    for (int index = 0; index < sinkCount; index++)
                    {
                        IScoreEvents_SinkHelper tmp_sinkHelper = (IScoreEvents_SinkHelper)m_aEventSinkHelpers[index];
                        if (tmp_sinkHelper.m_KeyStatusDelegate != null && tmp_sinkHelper.m_KeyStatusDelegate.Equals(value))
                        {
                            // The loop breaks immediately after, so the shifted list is never
                            // indexed again.
                            m_aEventSinkHelpers.RemoveAt(index);
                            m_ConnectionPoint.Unadvise(tmp_sinkHelper.m_dwCookie);
                            if (sinkCount == 1)
                            {
                                // After this, the next add reconnects through Init using the kept
                                // container.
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
        /// <summary>
        /// KeyCleanRecord: same add and remove steps, matched on m_KeyCleanRecordDelegate.
        /// </summary>
        public event IScoreEvents_KeyCleanRecordEventHandler KeyCleanRecord
        {
            add
            {
                lock (this)
                {
                    if (m_ConnectionPoint == null) Init();
                    IScoreEvents_SinkHelper tmp_sink = new IScoreEvents_SinkHelper();
                    int cookie = 0;
                    m_ConnectionPoint.Advise(tmp_sink, out cookie);
                    tmp_sink.m_dwCookie = cookie;
                    tmp_sink.m_KeyCleanRecordDelegate = value;
                    m_aEventSinkHelpers.Add(tmp_sink);
                    return;
                }
            }
            remove
            {
                lock (this)
                {
                    if (m_aEventSinkHelpers == null) return;
                    int sinkCount = m_aEventSinkHelpers.Count;
                    for (int index = 0; index < sinkCount; index++)
                    {
                        IScoreEvents_SinkHelper tmp_sinkHelper = (IScoreEvents_SinkHelper)m_aEventSinkHelpers[index];
                        if (tmp_sinkHelper.m_KeyCleanRecordDelegate != null && tmp_sinkHelper.m_KeyCleanRecordDelegate.Equals(value))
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
        /// <summary>
        /// KeyBatchStatus: same steps, matched on m_KeyBatchStatusDelegate.
        /// </summary>
        public event IScoreEvents_KeyBatchStatusEventHandler KeyBatchStatus
        {
            add
            {
                lock (this)
                {
                    if (m_ConnectionPoint == null) Init();
                    IScoreEvents_SinkHelper tmp_sink = new IScoreEvents_SinkHelper();
                    int cookie = 0;
                    m_ConnectionPoint.Advise(tmp_sink, out cookie);
                    tmp_sink.m_dwCookie = cookie;
                    tmp_sink.m_KeyBatchStatusDelegate = value;
                    m_aEventSinkHelpers.Add(tmp_sink);
                    return;
                }
            }
            remove
            {
                lock (this)
                {
                    if (m_aEventSinkHelpers == null) return;
                    int sinkCount = m_aEventSinkHelpers.Count;
                    for (int index = 0; index < sinkCount; index++)
                    {
                        IScoreEvents_SinkHelper tmp_sinkHelper = (IScoreEvents_SinkHelper)m_aEventSinkHelpers[index];
                        if (tmp_sinkHelper.m_KeyBatchStatusDelegate != null && tmp_sinkHelper.m_KeyBatchStatusDelegate.Equals(value))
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
        /// <summary>
        /// KeyStatusSN: same steps, matched on m_KeyStatusSNDelegate.
        /// </summary>
        public event IScoreEvents_KeyStatusSNEventHandler KeyStatusSN
        {
            add
            {
                lock (this)
                {
                    if (m_ConnectionPoint == null) Init();
                    IScoreEvents_SinkHelper tmp_sink = new IScoreEvents_SinkHelper();
                    int cookie = 0;
                    m_ConnectionPoint.Advise(tmp_sink, out cookie);
                    tmp_sink.m_dwCookie = cookie;
                    tmp_sink.m_KeyStatusSNDelegate = value;
                    m_aEventSinkHelpers.Add(tmp_sink);
                    return;
                }
            }
            remove
            {
                lock (this)
                {
                    if (m_aEventSinkHelpers == null) return;
                    int sinkCount = m_aEventSinkHelpers.Count;
                    for (int index = 0; index < sinkCount; index++)
                    {
                        IScoreEvents_SinkHelper tmp_sinkHelper = (IScoreEvents_SinkHelper)m_aEventSinkHelpers[index];
                        if (tmp_sinkHelper.m_KeyStatusSNDelegate != null && tmp_sinkHelper.m_KeyStatusSNDelegate.Equals(value))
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
        /// <summary>
        /// Stores the source only; the cast throws InvalidCastException if obj lacks
        /// IConnectionPointContainer.
        /// </summary>
        public IScoreEvents_EventProvider(System.Object obj)
        {
            m_ConnectionPointContainer = (IConnectionPointContainer)obj;
            return;
        }

        /// <summary>
        /// Unadvises every remaining sink, releases the connection point and suppresses finalization.
        /// </summary>
        public void Dispose()
        {
            lock (this)
            {
                // Skipped when nothing is subscribed, so repeated Dispose calls only reach
                // SuppressFinalize.
                if (m_ConnectionPoint != null)
                {
                    // Each remaining sink is unadvised by its own cookie before the point is
                    // released; the container is kept, so a later add can reconnect.
                    foreach (IScoreEvents_SinkHelper tmp_sinkHelper in m_aEventSinkHelpers)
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
