/*
 * Binds managed KeyStatus and KeyStatusSN handlers to a COM source through a single connection
 * point. The constructor stores the source as a container, and the first add makes Init find the
 * connection point by a fixed GUID and create the sink list. Each add advises a fresh sink helper
 * holding only its handler and records the cookie. Each remove unadvises the first sink whose
 * delegate equals the handler and drops the connection point once the list empties. The provider
 * instance is locked for every add and remove.
 */
namespace TorteNix {
using System;
using System.Runtime.InteropServices;
using System.Runtime.InteropServices.ComTypes;
using System.Collections;


internal sealed partial class ISequenceEvents_EventProvider: ISequenceEvents_Event, IDisposable
{
    /// <summary>
    /// Queried again by Init after a full release, so it lives as long as the provider.
    /// </summary>
    private IConnectionPointContainer m_ConnectionPointContainer;
    /// <summary>
    /// Shared by both events. It is null when no handler of either event is registered.
    /// </summary>
    private ArrayList m_aEventSinkHelpers;
    private IConnectionPoint m_ConnectionPoint;

    /// <summary>
    /// Only runs when no connection point is held, so no registered sink is lost.
    /// </summary>
    private void Init()
    {
        IConnectionPoint pCP = null;
        System.Guid tmp0;
        tmp0 = new System.Guid(new byte[]{(byte)246, (byte)7, (byte)3, (byte)187, (byte)12, (byte)107, (byte)111, (byte)79,  (byte)145, (byte)96, (byte)115, (byte)114, (byte)14, (byte)86, (byte)181, (byte)198});
        // Throws if the source offers no connection point for this GUID, and both fields stay
        // null.
        m_ConnectionPointContainer.FindConnectionPoint(ref tmp0, out pCP);
        m_ConnectionPoint = pCP;
        m_aEventSinkHelpers = new ArrayList();
    }

    /// <summary>
    /// Registers one sink per call, so duplicate delegates fire once for each registration.
    /// </summary>
    public void add_KeyStatus(ISequenceEvents_KeyStatusEventHandler eh)
    {
        System.Threading.Monitor.Enter(this);
        try
        {
            if (m_ConnectionPoint == null)
                Init();
            ISequenceEvents_SinkHelper esh = new ISequenceEvents_SinkHelper();
            int cookie = 0;
            // The cookie from Advise is the handle that remove needs for Unadvise.
            m_ConnectionPoint.Advise(esh, out cookie);
            esh.m_dwCookie = cookie;
            esh.m_KeyStatusDelegate = eh;
            m_aEventSinkHelpers.Add(esh);
        }
        finally
        {
            System.Threading.Monitor.Exit(this);
        }
    }

    /// <summary>
    /// Uses delegate equality and removes only the first match. A null or unknown handler changes
    /// nothing.
    /// </summary>
    public void remove_KeyStatus(ISequenceEvents_KeyStatusEventHandler eh)
    {
        System.Threading.Monitor.Enter(this);
        try
        {
            if (m_aEventSinkHelpers != null)
            {
                // The count before removal, used both as the loop bound and in the last-sink test.
                int cnt = m_aEventSinkHelpers.Count;
                for (int index = 0; index < cnt; index++)
                {
                    ISequenceEvents_SinkHelper esh = (ISequenceEvents_SinkHelper)m_aEventSinkHelpers[index];
                    if (esh.m_KeyStatusDelegate != null && esh.m_KeyStatusDelegate.Equals(eh))
                    {
                        m_aEventSinkHelpers.RemoveAt(index);
                        m_ConnectionPoint.Unadvise(esh.m_dwCookie);
                        // True only when the list had one sink. Releasing the wrapper and nulling
                        // both fields makes the next add call Init again.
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
    /// Follows the same steps as add_KeyStatus, filling the KeyStatusSN field.
    /// </summary>
    public void add_KeyStatusSN(ISequenceEvents_KeyStatusSNEventHandler eh)
    {
        System.Threading.Monitor.Enter(this);
        try
        {
            if (m_ConnectionPoint == null)
                Init();
            ISequenceEvents_SinkHelper esh = new ISequenceEvents_SinkHelper();
            int cookie = 0;
            m_ConnectionPoint.Advise(esh, out cookie);
            esh.m_dwCookie = cookie;
            esh.m_KeyStatusSNDelegate = eh;
            m_aEventSinkHelpers.Add(esh);
        }
        finally
        {
            System.Threading.Monitor.Exit(this);
        }
    }

    /// <summary>
    /// Sinks added for KeyStatus have a null KeyStatusSN field and are skipped.
    /// </summary>
    public void remove_KeyStatusSN(ISequenceEvents_KeyStatusSNEventHandler eh)
    {
        System.Threading.Monitor.Enter(this);
        try
        {
            if (m_aEventSinkHelpers != null)
            {
                int cnt = m_aEventSinkHelpers.Count;
                for (int index = 0; index < cnt; index++)
                {
                    ISequenceEvents_SinkHelper esh = (ISequenceEvents_SinkHelper)m_aEventSinkHelpers[index];
                    if (esh.m_KeyStatusSNDelegate != null && esh.m_KeyStatusSNDelegate.Equals(eh))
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
    /// Casting here throws InvalidCastException at construction for an object that is not a
    /// container.
    /// </summary>
    public ISequenceEvents_EventProvider(object obj)
    {
        m_ConnectionPointContainer = (IConnectionPointContainer)obj;
    }


    /// <summary>
    /// Runs the finalizer logic directly, then suppresses the garbage collector's own finalizer
    /// call.
    /// </summary>
    public void Dispose()
    {
        Finalize();
        GC.SuppressFinalize(this);
    }

}
}
