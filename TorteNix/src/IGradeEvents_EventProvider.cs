/*
 * Routes managed handlers for two COM events to a source object through one shared connection
 * point. The connection point is looked up lazily by a fixed interface GUID on the first add, and
 * the sink list is created at the same time. Every add gives its handler its own sink helper and
 * Advise cookie. Every remove unadvises the first matching sink, and when the last sink of either
 * event goes, it releases the connection point and resets both fields. Add and remove lock the
 * provider instance.
 */
namespace TorteNix {
using System;
using System.Runtime.InteropServices;
using System.Runtime.InteropServices.ComTypes;
using System.Collections;


internal sealed partial class IGradeEvents_EventProvider: IGradeEvents_Event, IDisposable
{
    /// <summary>
    /// Queried again by Init whenever a handler is added after all earlier ones were removed.
    /// </summary>
    private IConnectionPointContainer m_ConnectionPointContainer;
    /// <summary>
    /// Sinks for both events share this list. It is null whenever no handler is registered.
    /// </summary>
    private ArrayList m_aEventSinkHelpers;
    /// <summary>
    /// A null value here makes the next add call Init.
    /// </summary>
    private IConnectionPoint m_ConnectionPoint;

    private void Init()
    {
        IConnectionPoint pCP = null;
        System.Guid tmp0;
        tmp0 = new System.Guid(new byte[]{(byte)72, (byte)40, (byte)172, (byte)42, (byte)89, (byte)22, (byte)235, (byte)78,  (byte)179, (byte)191, (byte)76, (byte)245, (byte)231, (byte)236, (byte)26, (byte)206});
        // If the source has no connection point for this GUID, the call throws and both fields
        // stay null.
        m_ConnectionPointContainer.FindConnectionPoint(ref tmp0, out pCP);
        m_ConnectionPoint = pCP;
        m_aEventSinkHelpers = new ArrayList();
    }

    /// <summary>
    /// Adding a delegate twice registers two sinks, and each one needs its own remove.
    /// </summary>
    public void add_KeyStatus(IGradeEvents_KeyStatusEventHandler eh)
    {
        System.Threading.Monitor.Enter(this);
        try
        {
            if (m_ConnectionPoint == null)
                Init();
            IGradeEvents_SinkHelper esh = new IGradeEvents_SinkHelper();
            int cookie = 0;
            // The cookie returned here is what remove later passes to Unadvise.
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
    /// Compares delegates with Equals, so an equal delegate built from the same method and target
    /// removes the earlier registration. An unmatched or null eh changes nothing.
    /// </summary>
    public void remove_KeyStatus(IGradeEvents_KeyStatusEventHandler eh)
    {
        System.Threading.Monitor.Enter(this);
        try
        {
            if (m_aEventSinkHelpers != null)
            {
                // cnt is taken before RemoveAt; the break right after removal keeps the loop from
                // running past the shortened list.
                int cnt = m_aEventSinkHelpers.Count;
                for (int index = 0; index < cnt; index++)
                {
                    IGradeEvents_SinkHelper esh = (IGradeEvents_SinkHelper)m_aEventSinkHelpers[index];
                    if (esh.m_KeyStatusDelegate != null && esh.m_KeyStatusDelegate.Equals(eh))
                    {
                        m_aEventSinkHelpers.RemoveAt(index);
                        m_ConnectionPoint.Unadvise(esh.m_dwCookie);
                        // A count of one before removal means the list is now empty. For example,
                        // one KeyStatus sink removed with no KeyStatusSN sinks left releases the
                        // connection point.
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
    /// Follows the same steps as add_KeyStatus, filling the KeyStatusSN field, so that sink ignores
    /// KeyStatus callbacks.
    /// </summary>
    public void add_KeyStatusSN(IGradeEvents_KeyStatusSNEventHandler eh)
    {
        System.Threading.Monitor.Enter(this);
        try
        {
            if (m_ConnectionPoint == null)
                Init();
            IGradeEvents_SinkHelper esh = new IGradeEvents_SinkHelper();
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
    /// Skips sinks with a null KeyStatusSN field, which are the ones added for KeyStatus.
    /// </summary>
    public void remove_KeyStatusSN(IGradeEvents_KeyStatusSNEventHandler eh)
    {
        System.Threading.Monitor.Enter(this);
        try
        {
            if (m_aEventSinkHelpers != null)
            {
                int cnt = m_aEventSinkHelpers.Count;
                for (int index = 0; index < cnt; index++)
                {
                    IGradeEvents_SinkHelper esh = (IGradeEvents_SinkHelper)m_aEventSinkHelpers[index];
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
    /// The cast fails at once for an object that is not a connection point container. Nothing is
    /// advised until the first add.
    /// </summary>
    public IGradeEvents_EventProvider(object obj)
    {
        m_ConnectionPointContainer = (IConnectionPointContainer)obj;
    }


    /// <summary>
    /// Calls the finalizer logic directly, then suppresses finalization so it does not run a second
    /// time.
    /// </summary>
    public void Dispose()
    {
        Finalize();
        GC.SuppressFinalize(this);
    }

}
}
