/*
 * Routes keypad-management callbacks from a COM event source to .NET delegates.
 * IKeypadManageEvents_EventProvider looks up the source's connection point on the first
 * subscription. Each add then advises a new IKeypadManageEvents_SinkHelper on that point and
 * records it, with its cookie, in a list shared by all six events. The source calls the sink's
 * interface methods, which forward their arguments to the one delegate field that add filled. A
 * remove unadvises the first sink holding an equal delegate and releases the connection point once
 * the list would be empty; Dispose unadvises whatever sinks are left.
 */
namespace TorteNix
{
    using System;
    using System.Collections;
    using System.Runtime.InteropServices;
    using System.Runtime.InteropServices.ComTypes;

    /// <summary>
    /// Callback object handed to IConnectionPoint.Advise, one instance per subscription; the
    /// provider's add accessors fill only one of its delegate fields, so only the matching
    /// interface method forwards anything.
    /// </summary>
    [TypeLibType(TypeLibTypeFlags.FHidden)]
    [ClassInterface(ClassInterfaceType.None)]
    public sealed class IKeypadManageEvents_SinkHelper : IKeypadManageEvents
    {
        /// <summary>
        /// Handler slots, one per interface method; each stays null unless a provider add accessor
        /// sets it, and a null slot makes the matching method return without effect.
        /// </summary>
        public IKeypadManageEvents_KeyConfigEventHandler m_KeyConfigDelegate;
        public IKeypadManageEvents_KeyModelInfoEventHandler m_KeyModelInfoDelegate;
        public IKeypadManageEvents_KeyCommTestEventHandler m_KeyCommTestDelegate;
        public IKeypadManageEvents_KeyConfigMatchModeEventHandler m_KeyConfigMatchModeDelegate;
        public IKeypadManageEvents_KeyStudentNameEventHandler m_KeyStudentNameDelegate;
        public IKeypadManageEvents_KeyStudnetIDEventHandler m_KeyStudnetIDDelegate;
        /// <summary>
        /// Cookie that Advise returned for this sink; remove and Dispose pass it to Unadvise to
        /// detach exactly this sink, and it stays 0 until Advise has returned.
        /// </summary>
        public int m_dwCookie;

        /// <summary>
        /// Called by the COM source; forwards the key ID and channel unchanged to the handler when
        /// one is set, otherwise the callback is dropped for this sink.
        /// </summary>
        public void KeyConfig(int nKeyID, int nChannel)
        {
            if (m_KeyConfigDelegate != null)
            {
                m_KeyConfigDelegate(nKeyID, nChannel);
                return;
            }
        }

        public void KeyModelInfo(int nKeyID, int nDeviceClass, int nHardwareVersion, int nSoftwareVersion, string bsPowerVoltage)
        {
            if (m_KeyModelInfoDelegate != null)
            {
                m_KeyModelInfoDelegate(nKeyID, nDeviceClass, nHardwareVersion, nSoftwareVersion, bsPowerVoltage);
                return;
            }
        }

        public void KeyCommTest(int nKeyID, int nChannel, int nSignalStrength, int nSignalStrengthRange, int nSignalStatus)
        {
            if (m_KeyCommTestDelegate != null)
            {
                m_KeyCommTestDelegate(nKeyID, nChannel, nSignalStrength, nSignalStrengthRange, nSignalStatus);
                return;
            }
        }

        public void KeyConfigMatchMode(int nKeyID, int nChannel, int nMatchMode)
        {
            if (m_KeyConfigMatchModeDelegate != null)
            {
                m_KeyConfigMatchModeDelegate(nKeyID, nChannel, nMatchMode);
                return;
            }
        }

        public void KeyStudentName(int nKeyID, string bsStudentName)
        {
            if (m_KeyStudentNameDelegate != null)
            {
                m_KeyStudentNameDelegate(nKeyID, bsStudentName);
                return;
            }
        }

        public void KeyStudnetID(int nKeyID, string bsStudentID)
        {
            if (m_KeyStudnetIDDelegate != null)
            {
                m_KeyStudnetIDDelegate(nKeyID, bsStudentID);
                return;
            }
        }
        
        /// <summary>
        /// Internal, so sinks are created inside this assembly, such as by the provider's add
        /// accessors; every slot starts null and the cookie 0 until add fills them.
        /// </summary>
        internal IKeypadManageEvents_SinkHelper()
        {
            m_dwCookie = 0;
            m_KeyConfigDelegate = null;
            m_KeyModelInfoDelegate = null;
            m_KeyCommTestDelegate = null;
            m_KeyConfigMatchModeDelegate = null;
            m_KeyStudentNameDelegate = null;
            m_KeyStudnetIDDelegate = null;
        }
    }

    /// <summary>
    /// Implements the .NET event interface over one COM connection point. The container, the
    /// connection point and the sink list are shared by all six events, and every accessor and
    /// Dispose takes lock(this) so the point and the list are either both null or both set.
    /// </summary>
    sealed class IKeypadManageEvents_EventProvider : IKeypadManageEvents_Event, IDisposable
    {
        /// <summary>
        /// Source object from the constructor, kept for the provider's lifetime so Init can look
        /// the connection point up again after it has been released.
        /// </summary>
        private IConnectionPointContainer m_ConnectionPointContainer;
        /// <summary>
        /// Sinks advised on the current connection point across all six events; null before the
        /// first add, after the last removal and after Dispose.
        /// </summary>
        private ArrayList m_aEventSinkHelpers;
        /// <summary>
        /// Null means not connected; add tests this to decide whether Init must run first.
        /// </summary>
        private IConnectionPoint m_ConnectionPoint;
        /// <summary>
        /// Runs lazily from add, so constructing the provider makes no COM call. If
        /// FindConnectionPoint throws, neither field is assigned and the next add tries again.
        /// </summary>
        private void Init()
        {
            IConnectionPoint pCP = null;
            // The byte array gives the interface ID of the outgoing event interface that
            // FindConnectionPoint is asked for.
            Guid tmp_guid = new Guid(new byte[]{
                0x0F, 0x58, 0x62, 0x2C, 0x05, 0x10, 0xBB, 0x4D,
                0x9B, 0x73, 0xFF, 0x3C, 0xD5, 0xCE, 0x7A, 0x73
            });

            m_ConnectionPointContainer.FindConnectionPoint(ref tmp_guid, out pCP);

            m_ConnectionPoint = pCP;

            m_aEventSinkHelpers = new ArrayList();
            return;
        }
        /// <summary>
        /// Each add advises a separate sink, so adding the same handler twice creates two sinks
        /// with two cookies, and the handler then runs twice per callback.
        /// </summary>
        public event IKeypadManageEvents_KeyConfigEventHandler KeyConfig
        {
            add
            {
                // Locking the provider instance serializes add, remove and Dispose across all
                // events, since they share the list and the connection point.
                lock (this)
                {
                    if (m_ConnectionPoint == null) Init();
                    IKeypadManageEvents_SinkHelper tmp_sink = new IKeypadManageEvents_SinkHelper();
                    int cookie = 0;
                    // The sink is advised before its delegate is stored, so a callback arriving in
                    // between reaches a null slot and is ignored by this sink; if Advise throws,
                    // the sink is never added to the list.
                    m_ConnectionPoint.Advise(tmp_sink, out cookie);
                    tmp_sink.m_dwCookie = cookie;
                    tmp_sink.m_KeyConfigDelegate = value;
                    // Keeping the sink in the list is what lets remove find it by delegate and
                    // Dispose unadvise it by cookie.
                    m_aEventSinkHelpers.Add(tmp_sink);
                    return;
                }
            }
            // Removes at most one sink: the first in subscription order whose KeyConfig slot
            // equals the handler by Delegate.Equals. A handler that was never added leaves
            // everything unchanged.
            remove
            {
                lock (this)
                {
                    // Nothing is subscribed since construction, the last removal or Dispose.
                    if (m_aEventSinkHelpers == null) return;
                    // Taken before removal and counting sinks of every event, so it equals 1 only
                    // when the sink being removed is the provider's last one.
                    int sinkCount = m_aEventSinkHelpers.Count;
                    for (int index = 0; index < sinkCount; index++)
                    {
                        IKeypadManageEvents_SinkHelper tmp_sinkHelper = (IKeypadManageEvents_SinkHelper)m_aEventSinkHelpers[index];
                        if (tmp_sinkHelper.m_KeyConfigDelegate != null && tmp_sinkHelper.m_KeyConfigDelegate.Equals(value))
                        {
                            // The loop breaks right after this, so the shifted indices are never
                            // read.
                            m_aEventSinkHelpers.RemoveAt(index);
                            m_ConnectionPoint.Unadvise(tmp_sinkHelper.m_dwCookie);
                            // Example: handlers A then B on KeyConfig give a list of two. Removing
                            // B sees sinkCount 2 and keeps the connection; removing A next sees 1,
                            // unadvises A, releases the point and nulls both fields, so a later
                            // add runs Init again.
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
        /// KeyModelInfo: same add and remove steps, filling and matching only
        /// m_KeyModelInfoDelegate.
        /// </summary>
        public event IKeypadManageEvents_KeyModelInfoEventHandler KeyModelInfo
        {
            add
            {
                lock (this)
                {
                    if (m_ConnectionPoint == null) Init();
                    IKeypadManageEvents_SinkHelper tmp_sink = new IKeypadManageEvents_SinkHelper();
                    int cookie = 0;
                    m_ConnectionPoint.Advise(tmp_sink, out cookie);
                    tmp_sink.m_dwCookie = cookie;
                    tmp_sink.m_KeyModelInfoDelegate = value;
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
                        IKeypadManageEvents_SinkHelper tmp_sinkHelper = (IKeypadManageEvents_SinkHelper)m_aEventSinkHelpers[index];
                        if (tmp_sinkHelper.m_KeyModelInfoDelegate != null && tmp_sinkHelper.m_KeyModelInfoDelegate.Equals(value))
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
        /// KeyCommTest: same steps keyed on m_KeyCommTestDelegate; a handler added to another event
        /// never matches here because only this slot is compared.
        /// </summary>
        public event IKeypadManageEvents_KeyCommTestEventHandler KeyCommTest
        {
            add
            {
                lock (this)
                {
                    if (m_ConnectionPoint == null) Init();
                    IKeypadManageEvents_SinkHelper tmp_sink = new IKeypadManageEvents_SinkHelper();
                    int cookie = 0;
                    m_ConnectionPoint.Advise(tmp_sink, out cookie);
                    tmp_sink.m_dwCookie = cookie;
                    tmp_sink.m_KeyCommTestDelegate = value;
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
                        IKeypadManageEvents_SinkHelper tmp_sinkHelper = (IKeypadManageEvents_SinkHelper)m_aEventSinkHelpers[index];
                        if (tmp_sinkHelper.m_KeyCommTestDelegate != null && tmp_sinkHelper.m_KeyCommTestDelegate.Equals(value))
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
        /// KeyConfigMatchMode: same steps keyed on m_KeyConfigMatchModeDelegate.
        /// </summary>
        public event IKeypadManageEvents_KeyConfigMatchModeEventHandler KeyConfigMatchMode
        {
            add
            {
                lock (this)
                {
                    if (m_ConnectionPoint == null) Init();
                    IKeypadManageEvents_SinkHelper tmp_sink = new IKeypadManageEvents_SinkHelper();
                    int cookie = 0;
                    m_ConnectionPoint.Advise(tmp_sink, out cookie);
                    tmp_sink.m_dwCookie = cookie;
                    tmp_sink.m_KeyConfigMatchModeDelegate = value;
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
                        IKeypadManageEvents_SinkHelper tmp_sinkHelper = (IKeypadManageEvents_SinkHelper)m_aEventSinkHelpers[index];
                        if (tmp_sinkHelper.m_KeyConfigMatchModeDelegate != null && tmp_sinkHelper.m_KeyConfigMatchModeDelegate.Equals(value))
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
        /// KeyStudentName: same steps keyed on m_KeyStudentNameDelegate.
        /// </summary>
        public event IKeypadManageEvents_KeyStudentNameEventHandler KeyStudentName
        {
            add
            {
                lock (this)
                {
                    if (m_ConnectionPoint == null) Init();
                    IKeypadManageEvents_SinkHelper tmp_sink = new IKeypadManageEvents_SinkHelper();
                    int cookie = 0;
                    m_ConnectionPoint.Advise(tmp_sink, out cookie);
                    tmp_sink.m_dwCookie = cookie;
                    tmp_sink.m_KeyStudentNameDelegate = value;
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
                        IKeypadManageEvents_SinkHelper tmp_sinkHelper = (IKeypadManageEvents_SinkHelper)m_aEventSinkHelpers[index];
                        if (tmp_sinkHelper.m_KeyStudentNameDelegate != null && tmp_sinkHelper.m_KeyStudentNameDelegate.Equals(value))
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
        /// KeyStudnetID: same steps keyed on m_KeyStudnetIDDelegate.
        /// </summary>
        public event IKeypadManageEvents_KeyStudnetIDEventHandler KeyStudnetID
        {
            add
            {
                lock (this)
                {
                    if (m_ConnectionPoint == null) Init();
                    IKeypadManageEvents_SinkHelper tmp_sink = new IKeypadManageEvents_SinkHelper();
                    int cookie = 0;
                    m_ConnectionPoint.Advise(tmp_sink, out cookie);
                    tmp_sink.m_dwCookie = cookie;
                    tmp_sink.m_KeyStudnetIDDelegate = value;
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
                        IKeypadManageEvents_SinkHelper tmp_sinkHelper = (IKeypadManageEvents_SinkHelper)m_aEventSinkHelpers[index];
                        if (tmp_sinkHelper.m_KeyStudnetIDDelegate != null && tmp_sinkHelper.m_KeyStudnetIDDelegate.Equals(value))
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
        public IKeypadManageEvents_EventProvider(System.Object obj)
        {
            // The cast throws InvalidCastException when obj does not implement
            // IConnectionPointContainer, so a wrong source fails at construction rather than at
            // the first subscription.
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
                // Null means nothing is subscribed, so a repeated Dispose call does nothing beyond
                // SuppressFinalize.
                if (m_ConnectionPoint != null)
                {
                    // Each remaining sink is unadvised by its own cookie before the shared point
                    // is released; the container is kept, so a later add reconnects through Init.
                    foreach (IKeypadManageEvents_SinkHelper tmp_sinkHelper in m_aEventSinkHelpers)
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
