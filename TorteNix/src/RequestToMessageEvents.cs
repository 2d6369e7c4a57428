/*
 * Bridges COM connection-point events to .NET delegates. Each event provider wraps a COM object's
 * IConnectionPointContainer and looks up one connection point by interface ID on the first add_
 * call. Each add_ then creates a fresh sink helper, advises it on that point, and stores the
 * returned cookie and the caller's delegate in it. When the COM object raises an event it calls
 * the sink's method, which forwards the arguments to the delegate if one is set. Each remove_
 * unadvises and drops the newest sink holding an equal delegate, and releases the connection point
 * once the last sink is gone; all add and remove calls on one provider lock on that provider.
 */
using System;
using System.Collections;
using System.Runtime.InteropServices;
using System.Runtime.InteropServices.ComTypes;

namespace TorteNix
{
    internal sealed partial class IRequestEvents_EventProvider : IRequestEvents_Event, System.IDisposable
    {
        /// <summary>
        /// Set only by the constructor and read only by Init, which asks it for the connection
        /// point.
        /// </summary>
        System.Runtime.InteropServices.ComTypes.IConnectionPointContainer m_ConnectionPointContainer;
        /// <summary>
        /// Sinks currently advised, one per add_ call, in the order they were added; null before
        /// the first add_ and again after the last sink is removed.
        /// </summary>
        System.Collections.ArrayList m_aEventSinkHelpers;
        /// <summary>
        /// Null until the first add_ and set back to null when the last sink is removed, so a later
        /// add_ runs Init again and looks the point up afresh.
        /// </summary>
        IConnectionPoint m_ConnectionPoint;
        /// <summary>
        /// Looks up the connection point and starts an empty sink list; it is only reached under
        /// the lock and only while m_ConnectionPoint is null. If FindConnectionPoint throws,
        /// neither field is assigned and the exception reaches the add_ caller.
        /// </summary>
        private void Init()
        {
            IConnectionPoint pConnectionPoint = null;
            // Interface ID of the outgoing event interface this provider subscribes to, passed by
            // ref as FindConnectionPoint requires.
            Guid m_uuid = new Guid(new byte[] { 0xD0, 5, 0xE1, 0x1A, 0x49, 0xCD, 0xC3, 0x4A, 0x85, 0x4D, 0xDF, 0xA3, 0x28, 0xE2, 0xEA, 0xD0 });
            m_ConnectionPointContainer.FindConnectionPoint(ref m_uuid, out pConnectionPoint);
            m_ConnectionPoint = pConnectionPoint;
            m_aEventSinkHelpers = new ArrayList();
        }
        /// <summary>
        /// Subscribes one delegate. Every call, even with a delegate that is already subscribed,
        /// gets its own sink and cookie, so the COM object calls back once per subscription.
        /// </summary>
        public void add_KeyStatus(IRequestEvents_KeyStatusEventHandler newEvent)
        {
            // Locks on the provider itself so the lazy Init, the Advise and the list update happen
            // as one step against concurrent add_ and remove_ calls.
            System.Threading.Monitor.Enter(this);
            try
            {
                // Init connection point if this is first event
                if (null == m_ConnectionPoint)
                {
                    Init();
                }
                // A separate sink per subscription lets each one be unadvised on its own by its
                // cookie.
                IRequestEvents_SinkHelper newSink = new IRequestEvents_SinkHelper();
                int dwCookie = 0;
                // Advise registers the sink with the COM object and hands back the cookie Unadvise
                // needs later; if it throws, the sink never reaches the list.
                m_ConnectionPoint.Advise(newSink, out dwCookie);
                newSink.m_dwCookie = dwCookie;
                newSink.m_KeyStatusDelegate = newEvent;
                m_aEventSinkHelpers.Add(newSink);
            }
            finally
            {
                // Released in finally so a throwing Init or Advise does not leave the provider
                // locked.
                System.Threading.Monitor.Exit(this);
            }
        }
        /// <summary>
        /// Unsubscribes one matching delegate. A delegate that was never added, or a provider with
        /// no sinks, leaves everything unchanged.
        /// </summary>
        public void remove_KeyStatus(IRequestEvents_KeyStatusEventHandler oldEvent)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                // Null before any add_ and after the last sink went away, in which case there is
                // nothing to remove.
                if (null != m_aEventSinkHelpers)
                {
                    // cnt is the count before removal, so cnt == 1 below means the sink being
                    // removed is the only one left.
                    int cnt = m_aEventSinkHelpers.Count;
                    // Searching from the end removes the most recent match first. Example: sinks
                    // A, B, A for handlers a, b, a; removing a starts at index 2 and leaves A, B.
                    for (int index = cnt - 1; index >= 0; index--)
                    {
                        IRequestEvents_SinkHelper aSink = (IRequestEvents_SinkHelper)m_aEventSinkHelpers[index];
                        // Sinks created for ChairControl have a null KeyStatus delegate and are
                        // skipped; Equals matches delegates with the same target and method.
                        if (null != aSink.m_KeyStatusDelegate && aSink.m_KeyStatusDelegate.Equals(oldEvent))
                        {
                            m_aEventSinkHelpers.RemoveAt(index);
                            // The cookie saved by add_ tells the connection point which advise to
                            // drop.
                            m_ConnectionPoint.Unadvise(aSink.m_dwCookie);
                            if (cnt == 1)
                            {
                                // no more sinks, release connection point
                                System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                                // Clearing both fields returns the provider to its first-use
                                // state, so the next add_ calls Init.
                                m_ConnectionPoint = null;
                                m_aEventSinkHelpers = null;
                            }
                            // Only one sink is removed per call, so a delegate added twice needs
                            // two remove_ calls.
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
        /// Same steps as add_KeyStatus but fills the sink's ChairControl slot; both events share
        /// one connection point and one sink list.
        /// </summary>
        public void add_ChairControl(IRequestEvents_ChairControlEventHandler newEvent)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                // Init connection point if this is first event
                if (null == m_ConnectionPoint)
                {
                    Init();
                }
                IRequestEvents_SinkHelper newSink = new IRequestEvents_SinkHelper();
                int dwCookie = 0;
                // The cookie from Advise is stored on the sink before it joins the list, so
                // remove_ can always Unadvise it.
                m_ConnectionPoint.Advise(newSink, out dwCookie);
                newSink.m_dwCookie = dwCookie;
                newSink.m_ChairControlDelegate = newEvent;
                m_aEventSinkHelpers.Add(newSink);
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }
        /// <summary>
        /// Mirrors remove_KeyStatus but matches on the ChairControl delegate. Because the list is
        /// shared, the connection point is only released when no KeyStatus sinks remain either.
        /// </summary>
        public void remove_ChairControl(IRequestEvents_ChairControlEventHandler oldEvent)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                if (null != m_aEventSinkHelpers)
                {
                    int cnt = m_aEventSinkHelpers.Count;
                    for (int index = cnt - 1; index >= 0; index--)
                    {
                        IRequestEvents_SinkHelper aSink = (IRequestEvents_SinkHelper)m_aEventSinkHelpers[index];
                        // Only sinks whose ChairControl delegate is set can match; KeyStatus sinks
                        // are passed over.
                        if (null != aSink.m_ChairControlDelegate && aSink.m_ChairControlDelegate.Equals(oldEvent))
                        {
                            m_aEventSinkHelpers.RemoveAt(index);
                            m_ConnectionPoint.Unadvise(aSink.m_dwCookie);
                            // Example: with one KeyStatus and one ChairControl sink, cnt is 2, so
                            // removing the ChairControl sink keeps the connection point open.
                            if (cnt == 1)
                            {
                                // no more sinks, release connection point
                                System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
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
        /// Only casts and stores the container; no COM lookup happens until the first add_. The
        /// cast throws InvalidCastException if the object does not expose
        /// IConnectionPointContainer.
        /// </summary>
        public IRequestEvents_EventProvider(object pContainer)
        {
            m_ConnectionPointContainer = (System.Runtime.InteropServices.ComTypes.IConnectionPointContainer)pContainer;
        }
        /// <summary>
        /// Calls Finalize directly, then tells the garbage collector not to call it again for this
        /// object.
        /// </summary>
        public void Dispose()
        {
            this.Finalize();
            System.GC.SuppressFinalize(this);
        }
    }

    /// <summary>
    /// ClassInterfaceType.None keeps COM from seeing a generated class interface, so the sink is
    /// reached only through the event interface it implements; FHidden hides the type from type
    /// library browsers.
    /// </summary>
    [System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)]
    [System.Runtime.InteropServices.TypeLibType(System.Runtime.InteropServices.TypeLibTypeFlags.FHidden)]
    public sealed class IChoicesEvents_SinkHelper : IChoicesEvents
    {
        /// <summary>
        /// The provider sets exactly one of these two delegates on each sink; the other stays null.
        /// </summary>
        public IChoicesEvents_KeyStatusEventHandler m_KeyStatusDelegate;
        public IChoicesEvents_KeyStatusSNEventHandler m_KeyStatusSNDelegate;
        /// <summary>
        /// Cookie returned by Advise, kept so remove_ can Unadvise this exact sink.
        /// </summary>
        public int m_dwCookie;
        /// <summary>
        /// Called by the COM object when the event fires; passes the four arguments on unchanged,
        /// and does nothing on a sink created for KeyStatusSN.
        /// </summary>
        public void KeyStatus(string key, int status, string user_serial_no, double time_offset)
        {
            if (null != m_KeyStatusDelegate)
            {
                m_KeyStatusDelegate(key, status, user_serial_no, time_offset);
                return;
            }
        }
        /// <summary>
        /// Same forwarding for the serial-number variant; a sink created for KeyStatus leaves it
        /// with no effect.
        /// </summary>
        public void KeyStatusSN(string key, string sn, string user_serial_no, double time_offset)
        {
            if (null != m_KeyStatusSNDelegate)
            {
                m_KeyStatusSNDelegate(key, sn, user_serial_no, time_offset);
                return;
            }
        }
        // constructor
        internal IChoicesEvents_SinkHelper()
        {
            // Starts with no cookie and no delegates; the provider fills them in after Advise, so
            // a callback arriving in between finds null delegates and is dropped.
            m_dwCookie = 0;
            m_KeyStatusDelegate = null;
            m_KeyStatusSNDelegate = null;
        }
    }
    internal sealed partial class IChoicesEvents_EventProvider : IChoicesEvents_Event, System.IDisposable
    {
        /// <summary>
        /// Cast container from the constructor, used by Init to find the connection point.
        /// </summary>
        System.Runtime.InteropServices.ComTypes.IConnectionPointContainer m_ConnectionPointContainer;
        /// <summary>
        /// Shared by the KeyStatus and KeyStatusSN subscriptions; null whenever no sink is advised.
        /// </summary>
        System.Collections.ArrayList m_aEventSinkHelpers;
        /// <summary>
        /// Lazily found connection point, null again once the last sink is removed.
        /// </summary>
        IConnectionPoint m_ConnectionPoint;
        /// <summary>
        /// Runs under the lock on the first add_ or the first add_ after everything was removed.
        /// </summary>
        private void Init()
        {
            IConnectionPoint pConnectionPoint = null;
            // Interface ID of the event interface this provider subscribes to.
            Guid m_uuid = new Guid(new byte[] { 0xf6, 0xfb, 0xa6, 0x85, 0xa9, 0xb7, 0x29, 0x47, 0x93, 0x70, 0x9b, 0x00, 0x76, 0xf1, 0xca, 0xe2 });
            m_ConnectionPointContainer.FindConnectionPoint(ref m_uuid, out pConnectionPoint);
            m_ConnectionPoint = pConnectionPoint;
            m_aEventSinkHelpers = new ArrayList();
        }
        /// <summary>
        /// Gives each subscription its own sink with only the KeyStatus slot set.
        /// </summary>
        public void add_KeyStatus(IChoicesEvents_KeyStatusEventHandler newEvent)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                // Init connection point if this is first event
                if (null == m_ConnectionPoint)
                {
                    Init();
                }
                IChoicesEvents_SinkHelper newSink = new IChoicesEvents_SinkHelper();
                int dwCookie = 0;
                // If Advise throws, the connection point stays found but the sink is not listed.
                m_ConnectionPoint.Advise(newSink, out dwCookie);
                newSink.m_dwCookie = dwCookie;
                newSink.m_KeyStatusDelegate = newEvent;
                m_aEventSinkHelpers.Add(newSink);
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }
        /// <summary>
        /// Removes the newest sink whose KeyStatus delegate equals oldEvent and unadvises it by its
        /// cookie.
        /// </summary>
        public void remove_KeyStatus(IChoicesEvents_KeyStatusEventHandler oldEvent)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                if (null != m_aEventSinkHelpers)
                {
                    int cnt = m_aEventSinkHelpers.Count;
                    // Walking backwards means the first match found is the latest subscription of
                    // that delegate.
                    for (int index = cnt - 1; index >= 0; index--)
                    {
                        IChoicesEvents_SinkHelper aSink = (IChoicesEvents_SinkHelper)m_aEventSinkHelpers[index];
                        // KeyStatusSN sinks have no KeyStatus delegate and never match here.
                        if (null != aSink.m_KeyStatusDelegate && aSink.m_KeyStatusDelegate.Equals(oldEvent))
                        {
                            m_aEventSinkHelpers.RemoveAt(index);
                            m_ConnectionPoint.Unadvise(aSink.m_dwCookie);
                            // Only the removal of the very last sink, of either kind, releases the
                            // connection point and clears the list.
                            if (cnt == 1)
                            {
                                // no more sinks, release connection point
                                System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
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
        /// Same steps as add_KeyStatus, filling the KeyStatusSN slot instead.
        /// </summary>
        public void add_KeyStatusSN(IChoicesEvents_KeyStatusSNEventHandler newEvent)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                // Init connection point if this is first event
                if (null == m_ConnectionPoint)
                {
                    Init();
                }
                IChoicesEvents_SinkHelper newSink = new IChoicesEvents_SinkHelper();
                int dwCookie = 0;
                m_ConnectionPoint.Advise(newSink, out dwCookie);
                newSink.m_dwCookie = dwCookie;
                // The delegate is set after Advise, so events in between are ignored by the sink.
                newSink.m_KeyStatusSNDelegate = newEvent;
                m_aEventSinkHelpers.Add(newSink);
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }
        /// <summary>
        /// Mirrors remove_KeyStatus for the KeyStatusSN slot.
        /// </summary>
        public void remove_KeyStatusSN(IChoicesEvents_KeyStatusSNEventHandler oldEvent)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                if (null != m_aEventSinkHelpers)
                {
                    int cnt = m_aEventSinkHelpers.Count;
                    for (int index = cnt - 1; index >= 0; index--)
                    {
                        IChoicesEvents_SinkHelper aSink = (IChoicesEvents_SinkHelper)m_aEventSinkHelpers[index];
                        // Only sinks created by add_KeyStatusSN can match this check.
                        if (null != aSink.m_KeyStatusSNDelegate && aSink.m_KeyStatusSNDelegate.Equals(oldEvent))
                        {
                            m_aEventSinkHelpers.RemoveAt(index);
                            m_ConnectionPoint.Unadvise(aSink.m_dwCookie);
                            // Example: one sink of each kind gives cnt 2, so the connection point
                            // survives this removal.
                            if (cnt == 1)
                            {
                                // no more sinks, release connection point
                                System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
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
        /// Stores the container only; the first add_ triggers the connection-point lookup.
        /// </summary>
        public IChoicesEvents_EventProvider(object pContainer)
        {
            m_ConnectionPointContainer = (System.Runtime.InteropServices.ComTypes.IConnectionPointContainer)pContainer;
        }
        /// <summary>
        /// Calls Finalize directly, then SuppressFinalize so the garbage collector does not run it
        /// again.
        /// </summary>
        public void Dispose()
        {
            this.Finalize();
            System.GC.SuppressFinalize(this);
        }
    }

    /// <summary>
    /// Exposed to COM only through the event interface it implements and hidden from type library
    /// browsers.
    /// </summary>
    [System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)]
    [System.Runtime.InteropServices.TypeLibType(System.Runtime.InteropServices.TypeLibTypeFlags.FHidden)]
    public sealed class IDeskBrandEvents_SinkHelper : IDeskBrandEvents
    {
        /// <summary>
        /// Of these four delegates, the provider sets just the one matching the add_ call that
        /// created the sink.
        /// </summary>
        public IDeskBrandEvents_LampSwitchStatusEventHandler m_LampSwitchStatusDelegate;
        public IDeskBrandEvents_LampConfigEventHandler m_LampConfigDelegate;
        public IDeskBrandEvents_TimeStatusEventHandler m_TimeStatusDelegate;
        public IDeskBrandEvents_ScoreStatusEventHandler m_ScoreStatusDelegate;
        /// <summary>
        /// Advise cookie for this sink, read back by remove_ for Unadvise.
        /// </summary>
        public int m_dwCookie;
        /// <summary>
        /// Forwards desk_no, num, status and receiver as received; a sink made for another event
        /// ignores this call.
        /// </summary>
        public void LampSwitchStatus(int desk_no, int num, int status, string receiver)
        {
            if (null != m_LampSwitchStatusDelegate)
            {
                m_LampSwitchStatusDelegate(desk_no, num, status, receiver);
                return;
            }
        }
        /// <summary>
        /// Forwards the lamp configuration callback when this sink was created by add_LampConfig.
        /// </summary>
        public void LampConfig(int desk_no, int num, int config, string receiver)
        {
            if (null != m_LampConfigDelegate)
            {
                m_LampConfigDelegate(desk_no, num, config, receiver);
                return;
            }
        }
        /// <summary>
        /// Forwards desk_no and time only on a sink created by add_TimeStatus.
        /// </summary>
        public void TimeStatus(int desk_no, int time)
        {
            if (null != m_TimeStatusDelegate)
            {
                m_TimeStatusDelegate(desk_no, time);
                return;
            }
        }
        /// <summary>
        /// Forwards desk_no and score only on a sink created by add_ScoreStatus.
        /// </summary>
        public void ScoreStatus(int desk_no, int score)
        {
            if (null != m_ScoreStatusDelegate)
            {
                m_ScoreStatusDelegate(desk_no, score);
                return;
            }
        }
        // constructor
        internal IDeskBrandEvents_SinkHelper()
        {
            // All slots start null, so until the provider sets one, every callback on this sink
            // does nothing.
            m_dwCookie = 0;
            m_LampSwitchStatusDelegate = null;
            m_LampConfigDelegate = null;
            m_TimeStatusDelegate = null;
            m_ScoreStatusDelegate = null;
        }
    }
    internal sealed partial class IDeskBrandEvents_EventProvider : IDeskBrandEvents_Event, System.IDisposable
    {
        /// <summary>
        /// Container cast in the constructor and queried by Init.
        /// </summary>
        System.Runtime.InteropServices.ComTypes.IConnectionPointContainer m_ConnectionPointContainer;
        /// <summary>
        /// One list shared by all four event kinds; its count decides when the connection point is
        /// released.
        /// </summary>
        System.Collections.ArrayList m_aEventSinkHelpers;
        /// <summary>
        /// Null until the first subscription of any of the four events.
        /// </summary>
        IConnectionPoint m_ConnectionPoint;
        /// <summary>
        /// Looks up the single connection point that all four events are advised on.
        /// </summary>
        private void Init()
        {
            IConnectionPoint pConnectionPoint = null;
            // Interface ID passed to FindConnectionPoint for this event interface.
            Guid m_uuid = new Guid(new byte[] { 0xa6, 0x79, 0x7f, 5, 0xfc, 0x9a, 0xf3, 66, 0x99, 0xcc, 0x35, 0xd2, 0xa2, 0x30, 14, 0x9b });
            m_ConnectionPointContainer.FindConnectionPoint(ref m_uuid, out pConnectionPoint);
            m_ConnectionPoint = pConnectionPoint;
            m_aEventSinkHelpers = new ArrayList();
        }
        /// <summary>
        /// One sink per call, with only its LampSwitchStatus slot filled.
        /// </summary>
        public void add_LampSwitchStatus(IDeskBrandEvents_LampSwitchStatusEventHandler newEvent)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                // Init connection point if this is first event
                if (null == m_ConnectionPoint)
                {
                    Init();
                }
                IDeskBrandEvents_SinkHelper newSink = new IDeskBrandEvents_SinkHelper();
                int dwCookie = 0;
                // Each Advise yields a distinct cookie, which is what lets duplicate subscriptions
                // be removed one at a time.
                m_ConnectionPoint.Advise(newSink, out dwCookie);
                newSink.m_dwCookie = dwCookie;
                newSink.m_LampSwitchStatusDelegate = newEvent;
                m_aEventSinkHelpers.Add(newSink);
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }
        /// <summary>
        /// Drops the newest sink whose LampSwitchStatus delegate equals oldEvent, then unadvises
        /// it.
        /// </summary>
        public void remove_LampSwitchStatus(IDeskBrandEvents_LampSwitchStatusEventHandler oldEvent)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                if (null != m_aEventSinkHelpers)
                {
                    int cnt = m_aEventSinkHelpers.Count;
                    // Backwards walk so the latest equal subscription is the one removed.
                    for (int index = cnt - 1; index >= 0; index--)
                    {
                        IDeskBrandEvents_SinkHelper aSink = (IDeskBrandEvents_SinkHelper)m_aEventSinkHelpers[index];
                        // Sinks of the other three kinds hold null here and are skipped.
                        if (null != aSink.m_LampSwitchStatusDelegate && aSink.m_LampSwitchStatusDelegate.Equals(oldEvent))
                        {
                            m_aEventSinkHelpers.RemoveAt(index);
                            m_ConnectionPoint.Unadvise(aSink.m_dwCookie);
                            // Example: three LampConfig sinks and one LampSwitchStatus sink give
                            // cnt 4, so the point stays open.
                            if (cnt == 1)
                            {
                                // no more sinks, release connection point
                                System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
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
        /// Same pattern, filling the LampConfig slot.
        /// </summary>
        public void add_LampConfig(IDeskBrandEvents_LampConfigEventHandler newEvent)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                // Init connection point if this is first event
                if (null == m_ConnectionPoint)
                {
                    Init();
                }
                IDeskBrandEvents_SinkHelper newSink = new IDeskBrandEvents_SinkHelper();
                int dwCookie = 0;
                m_ConnectionPoint.Advise(newSink, out dwCookie);
                newSink.m_dwCookie = dwCookie;
                // Set after Advise; a callback racing with this line reaches a sink with no
                // delegate and is dropped.
                newSink.m_LampConfigDelegate = newEvent;
                m_aEventSinkHelpers.Add(newSink);
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }
        /// <summary>
        /// Removes one LampConfig subscription, newest first.
        /// </summary>
        public void remove_LampConfig(IDeskBrandEvents_LampConfigEventHandler oldEvent)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                if (null != m_aEventSinkHelpers)
                {
                    int cnt = m_aEventSinkHelpers.Count;
                    for (int index = cnt - 1; index >= 0; index--)
                    {
                        IDeskBrandEvents_SinkHelper aSink = (IDeskBrandEvents_SinkHelper)m_aEventSinkHelpers[index];
                        // Matches on the LampConfig slot only.
                        if (null != aSink.m_LampConfigDelegate && aSink.m_LampConfigDelegate.Equals(oldEvent))
                        {
                            m_aEventSinkHelpers.RemoveAt(index);
                            m_ConnectionPoint.Unadvise(aSink.m_dwCookie);
                            if (cnt == 1)
                            {
                                // no more sinks, release connection point
                                System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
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
        /// Same pattern, filling the TimeStatus slot.
        /// </summary>
        public void add_TimeStatus(IDeskBrandEvents_TimeStatusEventHandler newEvent)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                // Init connection point if this is first event
                if (null == m_ConnectionPoint)
                {
                    Init();
                }
                IDeskBrandEvents_SinkHelper newSink = new IDeskBrandEvents_SinkHelper();
                int dwCookie = 0;
                m_ConnectionPoint.Advise(newSink, out dwCookie);
                newSink.m_dwCookie = dwCookie;
                newSink.m_TimeStatusDelegate = newEvent;
                m_aEventSinkHelpers.Add(newSink);
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }
        /// <summary>
        /// Removes one TimeStatus subscription, newest first.
        /// </summary>
        public void remove_TimeStatus(IDeskBrandEvents_TimeStatusEventHandler oldEvent)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                if (null != m_aEventSinkHelpers)
                {
                    int cnt = m_aEventSinkHelpers.Count;
                    for (int index = cnt - 1; index >= 0; index--)
                    {
                        IDeskBrandEvents_SinkHelper aSink = (IDeskBrandEvents_SinkHelper)m_aEventSinkHelpers[index];
                        // Only sinks from add_TimeStatus carry a TimeStatus delegate.
                        if (null != aSink.m_TimeStatusDelegate && aSink.m_TimeStatusDelegate.Equals(oldEvent))
                        {
                            m_aEventSinkHelpers.RemoveAt(index);
                            m_ConnectionPoint.Unadvise(aSink.m_dwCookie);
                            if (cnt == 1)
                            {
                                // no more sinks, release connection point
                                System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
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
        /// Same pattern, filling the ScoreStatus slot.
        /// </summary>
        public void add_ScoreStatus(IDeskBrandEvents_ScoreStatusEventHandler newEvent)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                // Init connection point if this is first event
                if (null == m_ConnectionPoint)
                {
                    Init();
                }
                IDeskBrandEvents_SinkHelper newSink = new IDeskBrandEvents_SinkHelper();
                int dwCookie = 0;
                m_ConnectionPoint.Advise(newSink, out dwCookie);
                newSink.m_dwCookie = dwCookie;
                newSink.m_ScoreStatusDelegate = newEvent;
                m_aEventSinkHelpers.Add(newSink);
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }
        /// <summary>
        /// Removes one ScoreStatus subscription, newest first.
        /// </summary>
        public void remove_ScoreStatus(IDeskBrandEvents_ScoreStatusEventHandler oldEvent)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                if (null != m_aEventSinkHelpers)
                {
                    int cnt = m_aEventSinkHelpers.Count;
                    for (int index = cnt - 1; index >= 0; index--)
                    {
                        IDeskBrandEvents_SinkHelper aSink = (IDeskBrandEvents_SinkHelper)m_aEventSinkHelpers[index];
                        // Only sinks from add_ScoreStatus carry a ScoreStatus delegate.
                        if (null != aSink.m_ScoreStatusDelegate && aSink.m_ScoreStatusDelegate.Equals(oldEvent))
                        {
                            m_aEventSinkHelpers.RemoveAt(index);
                            m_ConnectionPoint.Unadvise(aSink.m_dwCookie);
                            // The connection point is released only when this was the sole
                            // remaining sink across all four events.
                            if (cnt == 1)
                            {
                                // no more sinks, release connection point
                                System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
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
        /// Stores the container; the connection point is looked up on the first add_.
        /// </summary>
        public IDeskBrandEvents_EventProvider(object pContainer)
        {
            m_ConnectionPointContainer = (System.Runtime.InteropServices.ComTypes.IConnectionPointContainer)pContainer;
        }
        /// <summary>
        /// Calls Finalize directly, then SuppressFinalize so the garbage collector skips it later.
        /// </summary>
        public void Dispose()
        {
            this.Finalize();
            System.GC.SuppressFinalize(this);
        }
    }

    /// <summary>
    /// Exposed to COM only through the event interface and hidden in type library browsers.
    /// </summary>
    [System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)]
    [System.Runtime.InteropServices.TypeLibType(System.Runtime.InteropServices.TypeLibTypeFlags.FHidden)]
    public sealed class ISelfExerciseEvents_SinkHelper : ISelfExerciseEvents
    {
        /// <summary>
        /// The only delegate on this sink, set by add_DataDownload after Advise.
        /// </summary>
        public ISelfExerciseEvents_DataDownloadEventHandler m_DataDownloadDelegate;
        public int m_dwCookie;
        /// <summary>
        /// Forwards type, count and msg unchanged when a delegate is set.
        /// </summary>
        public void DataDownload(int type, int count, string msg)
        {
            if (null != m_DataDownloadDelegate)
            {
                m_DataDownloadDelegate(type, count, msg);
                return;
            }
        }
        // constructor
        internal ISelfExerciseEvents_SinkHelper()
        {
            // No delegate yet, so a callback before the provider sets it does nothing.
            m_dwCookie = 0;
            m_DataDownloadDelegate = null;
        }
    }
    internal sealed partial class ISelfExerciseEvents_EventProvider : ISelfExerciseEvents_Event, System.IDisposable
    {
        /// <summary>
        /// Container cast in the constructor and queried by Init.
        /// </summary>
        System.Runtime.InteropServices.ComTypes.IConnectionPointContainer m_ConnectionPointContainer;
        /// <summary>
        /// One entry per DataDownload subscription; null when none are advised.
        /// </summary>
        System.Collections.ArrayList m_aEventSinkHelpers;
        /// <summary>
        /// Null until the first add_DataDownload and after the last removal.
        /// </summary>
        IConnectionPoint m_ConnectionPoint;
        /// <summary>
        /// Finds the connection point and resets the sink list on first use.
        /// </summary>
        private void Init()
        {
            IConnectionPoint pConnectionPoint = null;
            // Interface ID handed to FindConnectionPoint.
            Guid m_uuid = new Guid(new byte[] { 0x54, 0xa3, 0x25, 0x51, 0xca, 0x48, 0x51, 0x49, 0x9c, 0xc0, 0x87, 0xe6, 0x34, 15, 0xd9, 0x9d });
            m_ConnectionPointContainer.FindConnectionPoint(ref m_uuid, out pConnectionPoint);
            m_ConnectionPoint = pConnectionPoint;
            m_aEventSinkHelpers = new ArrayList();
        }
        /// <summary>
        /// Each call advises a new sink, so the same delegate added twice is called twice per
        /// event.
        /// </summary>
        public void add_DataDownload(ISelfExerciseEvents_DataDownloadEventHandler newEvent)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                // Init connection point if this is first event
                if (null == m_ConnectionPoint)
                {
                    Init();
                }
                ISelfExerciseEvents_SinkHelper newSink = new ISelfExerciseEvents_SinkHelper();
                int dwCookie = 0;
                // The cookie returned here is the only handle remove_ has on this advise.
                m_ConnectionPoint.Advise(newSink, out dwCookie);
                newSink.m_dwCookie = dwCookie;
                newSink.m_DataDownloadDelegate = newEvent;
                m_aEventSinkHelpers.Add(newSink);
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }
        /// <summary>
        /// Removes the newest sink holding an equal delegate, unadvising it by cookie.
        /// </summary>
        public void remove_DataDownload(ISelfExerciseEvents_DataDownloadEventHandler oldEvent)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                if (null != m_aEventSinkHelpers)
                {
                    int cnt = m_aEventSinkHelpers.Count;
                    for (int index = cnt - 1; index >= 0; index--)
                    {
                        ISelfExerciseEvents_SinkHelper aSink = (ISelfExerciseEvents_SinkHelper)m_aEventSinkHelpers[index];
                        // Equals compares target and method, so an equal but separately created
                        // delegate also matches.
                        if (null != aSink.m_DataDownloadDelegate && aSink.m_DataDownloadDelegate.Equals(oldEvent))
                        {
                            m_aEventSinkHelpers.RemoveAt(index);
                            m_ConnectionPoint.Unadvise(aSink.m_dwCookie);
                            // With a single event kind, this is true exactly when the last
                            // subscription goes away.
                            if (cnt == 1)
                            {
                                // no more sinks, release connection point
                                System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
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
        /// Stores the container; no COM call happens here.
        /// </summary>
        public ISelfExerciseEvents_EventProvider(object pContainer)
        {
            m_ConnectionPointContainer = (System.Runtime.InteropServices.ComTypes.IConnectionPointContainer)pContainer;
        }
        /// <summary>
        /// Calls Finalize directly, then SuppressFinalize to prevent a second run by the garbage
        /// collector.
        /// </summary>
        public void Dispose()
        {
            this.Finalize();
            System.GC.SuppressFinalize(this);
        }
    }

    /// <summary>
    /// Exposed to COM only through the event interface and hidden in type library browsers.
    /// </summary>
    [System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)]
    [System.Runtime.InteropServices.TypeLibType(System.Runtime.InteropServices.TypeLibTypeFlags.FHidden)]
    public sealed class IMessageEvents_SinkHelper : IMessageEvents
    {
        /// <summary>
        /// Exactly one of the two delegates is set on each sink, by the add_ call that created it.
        /// </summary>
        public IMessageEvents_KeyStatusEventHandler m_KeyStatusDelegate;
        public IMessageEvents_ReceiveMessageEventHandler m_ReceiveMessageDelegate;
        public int m_dwCookie;
        /// <summary>
        /// Forwards r and key_status only on a sink made by add_KeyStatus.
        /// </summary>
        public void KeyStatus(int r, int key_status)
        {
            if (null != m_KeyStatusDelegate)
            {
                m_KeyStatusDelegate(r, key_status);
                return;
            }
        }
        /// <summary>
        /// Forwards r and msg only on a sink made by add_ReceiveMessage.
        /// </summary>
        public void ReceiveMessage(int r, string msg)
        {
            if (null != m_ReceiveMessageDelegate)
            {
                m_ReceiveMessageDelegate(r, msg);
                return;
            }
        }
        // constructor
        internal IMessageEvents_SinkHelper()
        {
            // Both delegates start null, so early callbacks are ignored.
            m_dwCookie = 0;
            m_KeyStatusDelegate = null;
            m_ReceiveMessageDelegate = null;
        }
    }
    internal sealed partial class IMessageEvents_EventProvider : IMessageEvents_Event, System.IDisposable
    {
        /// <summary>
        /// Container cast in the constructor and queried by Init.
        /// </summary>
        System.Runtime.InteropServices.ComTypes.IConnectionPointContainer m_ConnectionPointContainer;
        /// <summary>
        /// Shared by KeyStatus and ReceiveMessage subscriptions; null when none remain.
        /// </summary>
        System.Collections.ArrayList m_aEventSinkHelpers;
        /// <summary>
        /// Looked up lazily and cleared after the last sink of either kind is removed.
        /// </summary>
        IConnectionPoint m_ConnectionPoint;
        /// <summary>
        /// Runs under the lock whenever an add_ finds no connection point.
        /// </summary>
        private void Init()
        {
            IConnectionPoint pConnectionPoint = null;
            // Interface ID of the event interface requested from the container.
            Guid m_uuid = new Guid(new byte[] { 200, 0x6c, 0x17, 0xe1, 7, 0xfc, 0x9e, 0x40, 0x84, 0x16, 0x38, 0xf7, 0x16, 0x40, 8, 9 });
            m_ConnectionPointContainer.FindConnectionPoint(ref m_uuid, out pConnectionPoint);
            m_ConnectionPoint = pConnectionPoint;
            m_aEventSinkHelpers = new ArrayList();
        }
        /// <summary>
        /// New sink per call with the KeyStatus slot filled after Advise.
        /// </summary>
        public void add_KeyStatus(IMessageEvents_KeyStatusEventHandler newEvent)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                // Init connection point if this is first event
                if (null == m_ConnectionPoint)
                {
                    Init();
                }
                IMessageEvents_SinkHelper newSink = new IMessageEvents_SinkHelper();
                int dwCookie = 0;
                // If Advise throws, the list is left as it was and the lock is released in
                // finally.
                m_ConnectionPoint.Advise(newSink, out dwCookie);
                newSink.m_dwCookie = dwCookie;
                newSink.m_KeyStatusDelegate = newEvent;
                m_aEventSinkHelpers.Add(newSink);
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }
        /// <summary>
        /// Removes the newest KeyStatus subscription equal to oldEvent.
        /// </summary>
        public void remove_KeyStatus(IMessageEvents_KeyStatusEventHandler oldEvent)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                if (null != m_aEventSinkHelpers)
                {
                    int cnt = m_aEventSinkHelpers.Count;
                    // Backwards search, stopping at the first match.
                    for (int index = cnt - 1; index >= 0; index--)
                    {
                        IMessageEvents_SinkHelper aSink = (IMessageEvents_SinkHelper)m_aEventSinkHelpers[index];
                        // ReceiveMessage sinks have a null KeyStatus delegate and are skipped.
                        if (null != aSink.m_KeyStatusDelegate && aSink.m_KeyStatusDelegate.Equals(oldEvent))
                        {
                            m_aEventSinkHelpers.RemoveAt(index);
                            m_ConnectionPoint.Unadvise(aSink.m_dwCookie);
                            // The point is released only if no ReceiveMessage sinks remain either.
                            if (cnt == 1)
                            {
                                // no more sinks, release connection point
                                System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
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
        /// Same pattern, filling the ReceiveMessage slot.
        /// </summary>
        public void add_ReceiveMessage(IMessageEvents_ReceiveMessageEventHandler newEvent)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                // Init connection point if this is first event
                if (null == m_ConnectionPoint)
                {
                    Init();
                }
                IMessageEvents_SinkHelper newSink = new IMessageEvents_SinkHelper();
                int dwCookie = 0;
                m_ConnectionPoint.Advise(newSink, out dwCookie);
                newSink.m_dwCookie = dwCookie;
                // Set after Advise, like every other add_ here.
                newSink.m_ReceiveMessageDelegate = newEvent;
                m_aEventSinkHelpers.Add(newSink);
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }
        /// <summary>
        /// Removes the newest ReceiveMessage subscription equal to oldEvent.
        /// </summary>
        public void remove_ReceiveMessage(IMessageEvents_ReceiveMessageEventHandler oldEvent)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                if (null != m_aEventSinkHelpers)
                {
                    int cnt = m_aEventSinkHelpers.Count;
                    for (int index = cnt - 1; index >= 0; index--)
                    {
                        IMessageEvents_SinkHelper aSink = (IMessageEvents_SinkHelper)m_aEventSinkHelpers[index];
                        // Only sinks created by add_ReceiveMessage can match.
                        if (null != aSink.m_ReceiveMessageDelegate && aSink.m_ReceiveMessageDelegate.Equals(oldEvent))
                        {
                            m_aEventSinkHelpers.RemoveAt(index);
                            m_ConnectionPoint.Unadvise(aSink.m_dwCookie);
                            // Example: one sink of each kind gives cnt 2, so removing this one
                            // keeps the point.
                            if (cnt == 1)
                            {
                                // no more sinks, release connection point
                                System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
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
        /// Stores the container; the first add_ triggers the lookup.
        /// </summary>
        public IMessageEvents_EventProvider(object pContainer)
        {
            m_ConnectionPointContainer = (System.Runtime.InteropServices.ComTypes.IConnectionPointContainer)pContainer;
        }
        /// <summary>
        /// Calls Finalize directly, then SuppressFinalize so the garbage collector does not call it
        /// again.
        /// </summary>
        public void Dispose()
        {
            this.Finalize();
            System.GC.SuppressFinalize(this);
        }
    }
}
