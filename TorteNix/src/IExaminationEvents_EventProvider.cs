/*
 * Connects managed handlers to a COM object's outgoing event interface through a connection point.
 * The constructor keeps the object as a connection point container. The first add call runs Init,
 * which looks up the connection point by a fixed interface GUID and creates the sink list. Each
 * add creates a new sink helper that holds only that handler, advises it and stores the returned
 * cookie. Each remove finds the first sink whose matching delegate equals the handler, unadvises
 * it by cookie, and releases the connection point once no sinks remain. All add and remove calls
 * lock the provider instance.
 */
namespace TorteNix {
using System;
using System.Runtime.InteropServices;
using System.Runtime.InteropServices.ComTypes;
using System.Collections;


internal sealed partial class IExaminationEvents_EventProvider: IExaminationEvents_Event, IDisposable
{
    /// <summary>
    /// Kept for the provider's whole lifetime, because Init may query it again after the last
    /// handler has been removed and the connection point released.
    /// </summary>
    private IConnectionPointContainer m_ConnectionPointContainer;
    /// <summary>
    /// Holds one sink helper per successful add, in add order, for all five events together. It is
    /// null before the first add and again after the last remove, which is how remove tells there
    /// is nothing to search.
    /// </summary>
    private ArrayList m_aEventSinkHelpers;
    /// <summary>
    /// Set lazily by Init and cleared when the last sink is removed; add treats null here as the
    /// signal to run Init.
    /// </summary>
    private IConnectionPoint m_ConnectionPoint;

    /// <summary>
    /// Called only from the add methods, under the lock and only while no connection point is held,
    /// so it never replaces a list that still has registered sinks.
    /// </summary>
    private void Init()
    {
        IConnectionPoint pCP = null;
        System.Guid tmp0;
        // The GUID names the outgoing event interface whose connection point is requested; the
        // sink helper must implement that interface for Advise to accept it.
        tmp0 = new System.Guid(new byte[]{(byte)95, (byte)155, (byte)135, (byte)227, (byte)129, (byte)69, (byte)106, (byte)65,  (byte)150, (byte)179, (byte)104, (byte)86, (byte)173, (byte)215, (byte)66, (byte)202});
        // The ComTypes declaration returns no HRESULT, so a container without this connection
        // point makes the call throw. m_ConnectionPoint and the list then stay null, and the next
        // add tries Init again.
        m_ConnectionPointContainer.FindConnectionPoint(ref tmp0, out pCP);
        m_ConnectionPoint = pCP;
        // Created together with the connection point, so the two fields are either both set or
        // both null.
        m_aEventSinkHelpers = new ArrayList();
    }

    /// <summary>
    /// Adding the same delegate twice creates two sinks with two cookies, so it runs twice per
    /// event and needs two removes.
    /// </summary>
    public void add_ExamProgress(IExaminationEvents_ExamProgressEventHandler eh)
    {
        // Locking the provider object itself makes add and remove calls for every event on this
        // provider run one at a time.
        System.Threading.Monitor.Enter(this);
        try
        {
            // This is true on the first registration, and again on the first registration after
            // the last handler was removed, so the connection point is reopened.
            if (m_ConnectionPoint == null)
                Init();
            // The sink forwards only the callback whose delegate field is set, so this sink
            // returns at once for the other four events the source sends it.
            IExaminationEvents_SinkHelper esh = new IExaminationEvents_SinkHelper();
            int cookie = 0;
            // Advise runs before the sink is listed. If it throws, nothing is recorded and the
            // finally block still releases the lock. The cookie is the only handle Unadvise
            // accepts, so it is kept on the sink.
            m_ConnectionPoint.Advise(esh, out cookie);
            esh.m_dwCookie = cookie;
            esh.m_ExamProgressDelegate = eh;
            m_aEventSinkHelpers.Add(esh);
        }
        finally
        {
            System.Threading.Monitor.Exit(this);
        }
    }

    /// <summary>
    /// Matching uses delegate equality, so a new delegate built from the same method and target
    /// also matches. When eh is null, when nothing matches, or when no sinks exist, nothing
    /// changes.
    /// </summary>
    public void remove_ExamProgress(IExaminationEvents_ExamProgressEventHandler eh)
    {
        System.Threading.Monitor.Enter(this);
        try
        {
            if (m_aEventSinkHelpers != null)
            {
                // cnt is the count before removal. The loop breaks right after RemoveAt, so the
                // shifted indexes are never read.
                int cnt = m_aEventSinkHelpers.Count;
                for (int index = 0; index < cnt; index++)
                {
                    IExaminationEvents_SinkHelper esh = (IExaminationEvents_SinkHelper)m_aEventSinkHelpers[index];
                    // Sinks added for other events have a null ExamProgress field and are skipped.
                    if (esh.m_ExamProgressDelegate != null && esh.m_ExamProgressDelegate.Equals(eh))
                    {
                        // The sink leaves the list before Unadvise, so if Unadvise throws, the
                        // sink is already gone from the list.
                        m_aEventSinkHelpers.RemoveAt(index);
                        m_ConnectionPoint.Unadvise(esh.m_dwCookie);
                        // cnt == 1 means this was the last sink of any event. For example, with
                        // three sinks, one remove leaves two and keeps the connection point. With
                        // one sink, its wrapper is released and both fields return to null.
                        if (cnt == 1)
                        {
                            //no more, clean up
                            Marshal.ReleaseComObject(m_ConnectionPoint);
                            m_ConnectionPoint = null;
                            m_aEventSinkHelpers = null;
                        }
                        break;
                    }
                }
            }
        }
        finally
        {
            System.Threading.Monitor.Exit(this);
        }
    }

    /// <summary>
    /// Follows the same steps as add_ExamProgress, storing the handler in the sink's ExamResult
    /// field.
    /// </summary>
    public void add_ExamResult(IExaminationEvents_ExamResultEventHandler eh)
    {
        System.Threading.Monitor.Enter(this);
        try
        {
            if (m_ConnectionPoint == null)
                Init();
            IExaminationEvents_SinkHelper esh = new IExaminationEvents_SinkHelper();
            int cookie = 0;
            m_ConnectionPoint.Advise(esh, out cookie);
            esh.m_dwCookie = cookie;
            esh.m_ExamResultDelegate = eh;
            m_aEventSinkHelpers.Add(esh);
        }
        finally
        {
            System.Threading.Monitor.Exit(this);
        }
    }

    /// <summary>
    /// Searches on the ExamResult field. The last-sink cleanup counts sinks of all five events, not
    /// only ExamResult ones.
    /// </summary>
    public void remove_ExamResult(IExaminationEvents_ExamResultEventHandler eh)
    {
        System.Threading.Monitor.Enter(this);
        try
        {
            if (m_aEventSinkHelpers != null)
            {
                int cnt = m_aEventSinkHelpers.Count;
                for (int index = 0; index < cnt; index++)
                {
                    IExaminationEvents_SinkHelper esh = (IExaminationEvents_SinkHelper)m_aEventSinkHelpers[index];
                    if (esh.m_ExamResultDelegate != null && esh.m_ExamResultDelegate.Equals(eh))
                    {
                        m_aEventSinkHelpers.RemoveAt(index);
                        m_ConnectionPoint.Unadvise(esh.m_dwCookie);
                        if (cnt == 1)
                        {
                            //no more, clean up
                            Marshal.ReleaseComObject(m_ConnectionPoint);
                            m_ConnectionPoint = null;
                            m_aEventSinkHelpers = null;
                        }
                        break;
                    }
                }
            }
        }
        finally
        {
            System.Threading.Monitor.Exit(this);
        }
    }

    /// <summary>
    /// Follows the same steps as add_ExamProgress, filling only the ClearCounter field.
    /// </summary>
    public void add_ClearCounter(IExaminationEvents_ClearCounterEventHandler eh)
    {
        System.Threading.Monitor.Enter(this);
        try
        {
            if (m_ConnectionPoint == null)
                Init();
            IExaminationEvents_SinkHelper esh = new IExaminationEvents_SinkHelper();
            int cookie = 0;
            m_ConnectionPoint.Advise(esh, out cookie);
            esh.m_dwCookie = cookie;
            esh.m_ClearCounterDelegate = eh;
            m_aEventSinkHelpers.Add(esh);
        }
        finally
        {
            System.Threading.Monitor.Exit(this);
        }
    }

    /// <summary>
    /// Removes at most one ClearCounter sink per call, the earliest one added that matches.
    /// </summary>
    public void remove_ClearCounter(IExaminationEvents_ClearCounterEventHandler eh)
    {
        System.Threading.Monitor.Enter(this);
        try
        {
            if (m_aEventSinkHelpers != null)
            {
                int cnt = m_aEventSinkHelpers.Count;
                for (int index = 0; index < cnt; index++)
                {
                    IExaminationEvents_SinkHelper esh = (IExaminationEvents_SinkHelper)m_aEventSinkHelpers[index];
                    if (esh.m_ClearCounterDelegate != null && esh.m_ClearCounterDelegate.Equals(eh))
                    {
                        m_aEventSinkHelpers.RemoveAt(index);
                        m_ConnectionPoint.Unadvise(esh.m_dwCookie);
                        if (cnt == 1)
                        {
                            //no more, clean up
                            Marshal.ReleaseComObject(m_ConnectionPoint);
                            m_ConnectionPoint = null;
                            m_aEventSinkHelpers = null;
                        }
                        break;
                    }
                }
            }
        }
        finally
        {
            System.Threading.Monitor.Exit(this);
        }
    }

    /// <summary>
    /// Each SubmittedAdvance handler gets its own sink and cookie, like the other add methods.
    /// </summary>
    public void add_SubmittedAdvance(IExaminationEvents_SubmittedAdvanceEventHandler eh)
    {
        System.Threading.Monitor.Enter(this);
        try
        {
            if (m_ConnectionPoint == null)
                Init();
            IExaminationEvents_SinkHelper esh = new IExaminationEvents_SinkHelper();
            int cookie = 0;
            m_ConnectionPoint.Advise(esh, out cookie);
            esh.m_dwCookie = cookie;
            esh.m_SubmittedAdvanceDelegate = eh;
            m_aEventSinkHelpers.Add(esh);
        }
        finally
        {
            System.Threading.Monitor.Exit(this);
        }
    }

    /// <summary>
    /// Matches on the SubmittedAdvance field. The connection point is released only when this
    /// removal empties the shared list.
    /// </summary>
    public void remove_SubmittedAdvance(IExaminationEvents_SubmittedAdvanceEventHandler eh)
    {
        System.Threading.Monitor.Enter(this);
        try
        {
            if (m_aEventSinkHelpers != null)
            {
                int cnt = m_aEventSinkHelpers.Count;
                for (int index = 0; index < cnt; index++)
                {
                    IExaminationEvents_SinkHelper esh = (IExaminationEvents_SinkHelper)m_aEventSinkHelpers[index];
                    if (esh.m_SubmittedAdvanceDelegate != null && esh.m_SubmittedAdvanceDelegate.Equals(eh))
                    {
                        m_aEventSinkHelpers.RemoveAt(index);
                        m_ConnectionPoint.Unadvise(esh.m_dwCookie);
                        if (cnt == 1)
                        {
                            //no more, clean up
                            Marshal.ReleaseComObject(m_ConnectionPoint);
                            m_ConnectionPoint = null;
                            m_aEventSinkHelpers = null;
                        }
                        break;
                    }
                }
            }
        }
        finally
        {
            System.Threading.Monitor.Exit(this);
        }
    }

    /// <summary>
    /// Follows the same lazy Init and Advise order as the other add methods, filling the
    /// SubmittedDataSN field.
    /// </summary>
    public void add_SubmittedDataSN(IExaminationEvents_SubmittedDataSNEventHandler eh)
    {
        System.Threading.Monitor.Enter(this);
        try
        {
            if (m_ConnectionPoint == null)
                Init();
            IExaminationEvents_SinkHelper esh = new IExaminationEvents_SinkHelper();
            int cookie = 0;
            m_ConnectionPoint.Advise(esh, out cookie);
            esh.m_dwCookie = cookie;
            esh.m_SubmittedDataSNDelegate = eh;
            m_aEventSinkHelpers.Add(esh);
        }
        finally
        {
            System.Threading.Monitor.Exit(this);
        }
    }

    /// <summary>
    /// Does nothing when the list is null, that is, when no handler of any event is registered.
    /// </summary>
    public void remove_SubmittedDataSN(IExaminationEvents_SubmittedDataSNEventHandler eh)
    {
        System.Threading.Monitor.Enter(this);
        try
        {
            if (m_aEventSinkHelpers != null)
            {
                int cnt = m_aEventSinkHelpers.Count;
                for (int index = 0; index < cnt; index++)
                {
                    IExaminationEvents_SinkHelper esh = (IExaminationEvents_SinkHelper)m_aEventSinkHelpers[index];
                    if (esh.m_SubmittedDataSNDelegate != null && esh.m_SubmittedDataSNDelegate.Equals(eh))
                    {
                        m_aEventSinkHelpers.RemoveAt(index);
                        m_ConnectionPoint.Unadvise(esh.m_dwCookie);
                        if (cnt == 1)
                        {
                            //no more, clean up
                            Marshal.ReleaseComObject(m_ConnectionPoint);
                            m_ConnectionPoint = null;
                            m_aEventSinkHelpers = null;
                        }
                        break;
                    }
                }
            }
        }
        finally
        {
            System.Threading.Monitor.Exit(this);
        }
    }

    /// <summary>
    /// An object that is not a connection point container fails here with InvalidCastException. No
    /// connection is opened until the first add.
    /// </summary>
    public IExaminationEvents_EventProvider(object obj)
    {
        m_ConnectionPointContainer = (IConnectionPointContainer)obj;
    }


    /// <summary>
    /// Runs the finalizer logic directly, then tells the garbage collector not to run the finalizer
    /// again for this object.
    /// </summary>
    public void Dispose()
    {
        Finalize();
        GC.SuppressFinalize(this);
    }

}
}
