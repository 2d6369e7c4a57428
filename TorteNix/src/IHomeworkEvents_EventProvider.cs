/*
 * Attaches managed handlers for the HomeworkResult and DataDownload COM events through one
 * connection point on a source object. The constructor keeps the object as a container. The first
 * add runs Init, which finds the connection point by a fixed GUID and creates the sink list. Each
 * add advises a new sink helper that carries one handler and keeps its cookie. Each remove
 * unadvises the first sink whose delegate equals the given handler, and after the last one it
 * releases the connection point so a later add starts again. Every call holds the instance lock.
 */
namespace TorteNix {
using System;
using System.Runtime.InteropServices;
using System.Runtime.InteropServices.ComTypes;
using System.Collections;


internal sealed partial class IHomeworkEvents_EventProvider: IHomeworkEvents_Event, IDisposable
{
    /// <summary>
    /// Reused by Init each time the connection point has to be found again.
    /// </summary>
    private IConnectionPointContainer m_ConnectionPointContainer;
    /// <summary>
    /// One entry per registered handler of either event. It is null when none is registered.
    /// </summary>
    private ArrayList m_aEventSinkHelpers;
    private IConnectionPoint m_ConnectionPoint;

    /// <summary>
    /// Runs only under the lock and only while m_ConnectionPoint is null.
    /// </summary>
    private void Init()
    {
        IConnectionPoint pCP = null;
        System.Guid tmp0;
        tmp0 = new System.Guid(new byte[]{(byte)27, (byte)151, (byte)246, (byte)37, (byte)71, (byte)182, (byte)89, (byte)78,  (byte)167, (byte)42, (byte)236, (byte)178, (byte)109, (byte)220, (byte)216, (byte)46});
        // A failing lookup throws, and m_ConnectionPoint stays null, so the following add retries.
        m_ConnectionPointContainer.FindConnectionPoint(ref tmp0, out pCP);
        m_ConnectionPoint = pCP;
        m_aEventSinkHelpers = new ArrayList();
    }

    /// <summary>
    /// Each call registers a separate sink, even for a delegate that is already registered.
    /// </summary>
    public void add_HomeworkResult(IHomeworkEvents_HomeworkResultEventHandler eh)
    {
        System.Threading.Monitor.Enter(this);
        try
        {
            if (m_ConnectionPoint == null)
                Init();
            IHomeworkEvents_SinkHelper esh = new IHomeworkEvents_SinkHelper();
            int cookie = 0;
            // If Advise throws, the sink is never listed and the finally block releases the lock.
            m_ConnectionPoint.Advise(esh, out cookie);
            esh.m_dwCookie = cookie;
            esh.m_HomeworkResultDelegate = eh;
            m_aEventSinkHelpers.Add(esh);
        }
        finally
        {
            System.Threading.Monitor.Exit(this);
        }
    }

    /// <summary>
    /// Removes the earliest matching HomeworkResult sink only. An absent or null handler leaves
    /// everything unchanged.
    /// </summary>
    public void remove_HomeworkResult(IHomeworkEvents_HomeworkResultEventHandler eh)
    {
        System.Threading.Monitor.Enter(this);
        try
        {
            if (m_aEventSinkHelpers != null)
            {
                int cnt = m_aEventSinkHelpers.Count;
                for (int index = 0; index < cnt; index++)
                {
                    IHomeworkEvents_SinkHelper esh = (IHomeworkEvents_SinkHelper)m_aEventSinkHelpers[index];
                    // A DataDownload sink has a null HomeworkResult field and never matches here.
                    if (esh.m_HomeworkResultDelegate != null && esh.m_HomeworkResultDelegate.Equals(eh))
                    {
                        m_aEventSinkHelpers.RemoveAt(index);
                        m_ConnectionPoint.Unadvise(esh.m_dwCookie);
                        // For example, with two sinks cnt is 2, so the connection point stays
                        // open. With one sink, it is released and both fields are nulled.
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
    /// Follows the same lazy Init and Advise order as add_HomeworkResult, filling the DataDownload
    /// field.
    /// </summary>
    public void add_DataDownload(IHomeworkEvents_DataDownloadEventHandler eh)
    {
        System.Threading.Monitor.Enter(this);
        try
        {
            if (m_ConnectionPoint == null)
                Init();
            IHomeworkEvents_SinkHelper esh = new IHomeworkEvents_SinkHelper();
            int cookie = 0;
            m_ConnectionPoint.Advise(esh, out cookie);
            esh.m_dwCookie = cookie;
            esh.m_DataDownloadDelegate = eh;
            m_aEventSinkHelpers.Add(esh);
        }
        finally
        {
            System.Threading.Monitor.Exit(this);
        }
    }

    /// <summary>
    /// Matches on the DataDownload field. The shared count decides whether the connection point is
    /// released.
    /// </summary>
    public void remove_DataDownload(IHomeworkEvents_DataDownloadEventHandler eh)
    {
        System.Threading.Monitor.Enter(this);
        try
        {
            if (m_aEventSinkHelpers != null)
            {
                int cnt = m_aEventSinkHelpers.Count;
                for (int index = 0; index < cnt; index++)
                {
                    IHomeworkEvents_SinkHelper esh = (IHomeworkEvents_SinkHelper)m_aEventSinkHelpers[index];
                    if (esh.m_DataDownloadDelegate != null && esh.m_DataDownloadDelegate.Equals(eh))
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
    /// Only stores the cast object, which throws InvalidCastException if it is not a container.
    /// </summary>
    public IHomeworkEvents_EventProvider(object obj)
    {
        m_ConnectionPointContainer = (IConnectionPointContainer)obj;
    }


    /// <summary>
    /// Runs the finalizer logic, then keeps the garbage collector from running it again.
    /// </summary>
    public void Dispose()
    {
        Finalize();
        GC.SuppressFinalize(this);
    }

}
}
