/*
 * Bridges COM connection-point events to .NET delegates for the TorteNix event interfaces. Each
 * sink helper implements one event interface and forwards each incoming call to the delegate
 * stored for that event, dropping the call when that delegate is null. Each event provider takes a
 * connection-point container and finds the connection point on the first handler added. After
 * that, every add creates a new sink, advises it and keeps it in a list with its cookie. Remove
 * finds the first sink holding an equal delegate, unadvises it, and releases the connection point
 * when it was the last sink, so the next add connects again from scratch.
 */
namespace TorteNix {
    
    /// <summary>
    /// IHardwareMonitorEvents_SinkHelper.
    /// </summary>
    [System.Runtime.InteropServices.TypeLibType(System.Runtime.InteropServices.TypeLibTypeFlags.FHidden)]
    [System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)]
    public sealed class IHardwareMonitorEvents_SinkHelper : IHardwareMonitorEvents {
        
        /// <summary>
        /// Target for KeyStatus calls; the provider's add_KeyStatus sets it, and otherwise it stays
        /// null so this sink ignores KeyStatus.
        /// </summary>
        public IHardwareMonitorEvents_KeyStatusEventHandler m_KeyStatusDelegate;
        
        /// <summary>
        /// Target for KeyStatusSN calls; add_KeyStatusSN sets it, and a sink made for KeyStatus
        /// leaves it null.
        /// </summary>
        public IHardwareMonitorEvents_KeyStatusSNEventHandler m_KeyStatusSNDelegate;
        
        /// <summary>
        /// Cookie returned by IConnectionPoint.Advise for this sink; the provider passes it back to
        /// Unadvise on removal, and it is 0 until the sink is advised.
        /// </summary>
        public int m_dwCookie;
        
        /// <summary>
        /// Method KeyStatus.
        /// </summary>
        public void KeyStatus(string baseTag, int keyId, int mode, int status, double time, int value) {
            // The connection point calls every advised sink for every event, so a sink registered
            // for KeyStatusSN arrives here with this field null and the call is dropped instead of
            // throwing.
            if ((this.m_KeyStatusDelegate != null)) {
                this.m_KeyStatusDelegate(baseTag, keyId, mode, status, time, value);
            }
        }
        
        /// <summary>
        /// Method KeyStatusSN.
        /// </summary>
        public void KeyStatusSN(string baseTag, string keySN, int mode, int status, double time, int value, double timeStamp) {
            // Same guard as KeyStatus: only a sink created by add_KeyStatusSN has this delegate,
            // so other sinks skip the event.
            if ((this.m_KeyStatusSNDelegate != null)) {
                this.m_KeyStatusSNDelegate(baseTag, keySN, mode, status, time, value, timeStamp);
            }
        }
        
        /// <summary>
        /// Internal, so outside callers cannot create a sink themselves; the provider builds one
        /// per handler and then fills in the cookie and exactly one delegate.
        /// </summary>
        internal IHardwareMonitorEvents_SinkHelper() {
            this.m_dwCookie = 0;
            this.m_KeyStatusDelegate = null;
            this.m_KeyStatusSNDelegate = null;
        }
    }
    
    /// <summary>
    /// IHardwareMonitorEvents_EventProvider.
    /// </summary>
    internal sealed partial class IHardwareMonitorEvents_EventProvider : IHardwareMonitorEvents_Event, System.IDisposable {
        
        /// <summary>
        /// Set once by the constructor and used by Init to look up the connection point again
        /// whenever the provider reconnects.
        /// </summary>
        private System.Runtime.InteropServices.ComTypes.IConnectionPointContainer m_ConnectionPointContainer;
        
        /// <summary>
        /// Holds one sink per registered handler, in add order; it is null before the first add and
        /// again after the last sink is removed.
        /// </summary>
        private System.Collections.ArrayList m_aEventSinkHelpers;
        
        /// <summary>
        /// Null means not connected, either never initialized or released by the last removal; the
        /// add methods test it to decide whether to call Init.
        /// </summary>
        private System.Runtime.InteropServices.ComTypes.IConnectionPoint m_ConnectionPoint;
        
        /// <summary>
        /// Connects lazily: finds the connection point for the event interface and starts an empty
        /// sink list, replacing both fields together so they stay in step.
        /// </summary>
        private void Init() {
            System.Runtime.InteropServices.ComTypes.IConnectionPoint tmp = null;
            // The interface ID of the outgoing event interface, built from 16 bytes;
            // FindConnectionPoint takes it by ref.
            System.Guid tmp0 = new System.Guid(new byte[] {
                        215,
                        242,
                        212,
                        222,
                        194,
                        200,
                        171,
                        67,
                        145,
                        172,
                        114,
                        100,
                        222,
                        80,
                        88,
                        174});
            // A failing HRESULT from the container comes back as an exception through interop,
            // which leaves m_ConnectionPoint null and lets the caller's finally release the lock.
            this.m_ConnectionPointContainer.FindConnectionPoint(ref tmp0, out tmp);
            this.m_ConnectionPoint = tmp;
            // A fresh list on every Init means a reconnect after full release never sees sinks
            // from the earlier connection.
            this.m_aEventSinkHelpers = new System.Collections.ArrayList();
        }
        
        /// <summary>
        /// Add Method.
        /// </summary>
        public void add_KeyStatus(IHardwareMonitorEvents_KeyStatusEventHandler handler) {
            try {
                // Locking on the provider instance serializes every add and remove, so Init,
                // Advise and the list update happen as one step per caller.
                System.Threading.Monitor.Enter(this);
                // Connects on the first subscription, or again after the last removal cleared the
                // connection point.
                if ((this.m_ConnectionPoint == null)) {
                    this.Init();
                }
                // Each handler gets its own sink even when the same handler is added twice; two
                // adds give two sinks and two separate callbacks per event.
                IHardwareMonitorEvents_SinkHelper tmp = new IHardwareMonitorEvents_SinkHelper();
                int tmp0 = 0;
                // Advise registers the sink with the event source and returns the cookie that
                // identifies this one registration.
                this.m_ConnectionPoint.Advise(tmp, out tmp0);
                // The cookie is kept on the sink itself so remove_KeyStatus can unadvise the exact
                // registration it matches.
                tmp.m_dwCookie = tmp0;
                // Only this delegate is set, so the sink's KeyStatusSN method stays a no-op.
                tmp.m_KeyStatusDelegate = handler;
                // The sink is listed only after Advise succeeds; if Advise throws, nothing is
                // added and the list matches the registrations.
                this.m_aEventSinkHelpers.Add(tmp);
            }
            finally {
                // Runs even when Init or Advise throws, so the lock is never left held.
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Remove Method.
        /// </summary>
        public void remove_KeyStatus(IHardwareMonitorEvents_KeyStatusEventHandler handler) {
            try {
                // Takes the same lock as the add methods so a removal cannot interleave with an
                // Advise or an Init.
                System.Threading.Monitor.Enter(this);
                // A null list means nothing is subscribed (never added, or already fully
                // released), so the call does nothing.
                if ((this.m_aEventSinkHelpers != null)) {
                    // The count is taken before any removal; the loop breaks right after removing,
                    // so the shifted indexes are never read, and the count tells whether this was
                    // the last sink.
                    int tmp = this.m_aEventSinkHelpers.Count;
                    int i = 0;
                    // Linear scan from the front; only the first matching sink is removed, so a
                    // handler added twice needs two removes.
                    for (; (i < tmp); i = (i + 1)) {
                        IHardwareMonitorEvents_SinkHelper tmp0 = ((IHardwareMonitorEvents_SinkHelper)(this.m_aEventSinkHelpers[i]));
                        // Delegate equality compares target and method, so a new delegate built
                        // from the same method and object still matches; sinks made for
                        // KeyStatusSN have a null field here and are skipped.
                        if ((((tmp0.m_KeyStatusDelegate != null) 
                                    && tmp0.m_KeyStatusDelegate.Equals(handler)) 
                                    != false)) {
                            // The sink leaves the list first, then its registration is cancelled
                            // with the cookie stored at add time.
                            this.m_aEventSinkHelpers.RemoveAt(i);
                            // After Unadvise the source no longer calls this sink.
                            this.m_ConnectionPoint.Unadvise(tmp0.m_dwCookie);
                            // tmp is the count before removal: with 3 sinks, tmp is 3, so the loop
                            // stops and 2 sinks stay advised; with 1 sink, tmp is 1 and the code
                            // falls through to disconnect.
                            if ((tmp > 1)) {
                                break;
                            }
                            // With no sinks left, the runtime wrapper for the connection point is
                            // released instead of waiting for garbage collection.
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            // Clearing both fields puts the provider back in the unconnected
                            // state, so the next add runs Init again.
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
                            break;
                        }
                    }
                }
            }
            finally {
                // Releases the lock on every path, including an exception from Unadvise or
                // ReleaseComObject.
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Add Method.
        /// </summary>
        public void add_KeyStatusSN(IHardwareMonitorEvents_KeyStatusSNEventHandler handler) {
            // Same locking, lazy connect and per-handler sink as add_KeyStatus, but the new sink
            // carries a KeyStatusSN delegate.
            try {
                System.Threading.Monitor.Enter(this);
                if ((this.m_ConnectionPoint == null)) {
                    this.Init();
                }
                IHardwareMonitorEvents_SinkHelper tmp = new IHardwareMonitorEvents_SinkHelper();
                int tmp0 = 0;
                this.m_ConnectionPoint.Advise(tmp, out tmp0);
                tmp.m_dwCookie = tmp0;
                // Setting only the SN delegate means this sink ignores KeyStatus calls.
                tmp.m_KeyStatusSNDelegate = handler;
                this.m_aEventSinkHelpers.Add(tmp);
            }
            finally {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Remove Method.
        /// </summary>
        public void remove_KeyStatusSN(IHardwareMonitorEvents_KeyStatusSNEventHandler handler) {
            try {
                System.Threading.Monitor.Enter(this);
                // Same first-match removal as remove_KeyStatus, matching on the KeyStatusSN
                // delegate; KeyStatus and KeyStatusSN sinks share one list, so the last sink of
                // either kind releases the connection.
                if ((this.m_aEventSinkHelpers != null)) {
                    int tmp = this.m_aEventSinkHelpers.Count;
                    int i = 0;
                    for (; (i < tmp); i = (i + 1)) {
                        IHardwareMonitorEvents_SinkHelper tmp0 = ((IHardwareMonitorEvents_SinkHelper)(this.m_aEventSinkHelpers[i]));
                        if ((((tmp0.m_KeyStatusSNDelegate != null) 
                                    && tmp0.m_KeyStatusSNDelegate.Equals(handler)) 
                                    != false)) {
                            this.m_aEventSinkHelpers.RemoveAt(i);
                            this.m_ConnectionPoint.Unadvise(tmp0.m_dwCookie);
                            // Count before removal above 1 means other sinks of either event kind
                            // remain, so the connection point is kept.
                            if ((tmp > 1)) {
                                break;
                            }
                            // Last sink gone: release the connection point and clear both fields
                            // so the next add reconnects.
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
                            break;
                        }
                    }
                }
            }
            finally {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Constructor.
        /// </summary>
        public IHardwareMonitorEvents_EventProvider(object container) {
            // The container must implement IConnectionPointContainer, otherwise this cast throws
            // InvalidCastException; no connection is made until the first handler is added.
            this.m_ConnectionPointContainer = ((System.Runtime.InteropServices.ComTypes.IConnectionPointContainer)(container));
        }
        
        /// <summary>
        /// Calls Finalize through reflection, which dispatches to the most derived Finalize, then
        /// suppresses the runtime's own finalizer call so that cleanup does not run a second time.
        /// </summary>
        public void Dispose() {
            typeof(object).GetMethod("Finalize", System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.NonPublic).Invoke(this, null);
            System.GC.SuppressFinalize(this);
        }
    }
}
namespace TorteNix {
    
    /// <summary>
    /// IHardwareTestEvents_SinkHelper.
    /// </summary>
    [System.Runtime.InteropServices.TypeLibType(System.Runtime.InteropServices.TypeLibTypeFlags.FHidden)]
    [System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)]
    public sealed class IHardwareTestEvents_SinkHelper : IHardwareTestEvents {
        
        /// <summary>
        /// Target for KeyTestStatus; add_KeyTestStatus sets it on its own sink, and other sinks
        /// keep it null.
        /// </summary>
        public IHardwareTestEvents_KeyTestStatusEventHandler m_KeyTestStatusDelegate;
        
        /// <summary>
        /// Target for KeyMonitorStatus; set only on sinks created by add_KeyMonitorStatus.
        /// </summary>
        public IHardwareTestEvents_KeyMonitorStatusEventHandler m_KeyMonitorStatusDelegate;
        
        /// <summary>
        /// Target for KeyTestStatusSN; null on sinks created for the other three events.
        /// </summary>
        public IHardwareTestEvents_KeyTestStatusSNEventHandler m_KeyTestStatusSNDelegate;
        
        /// <summary>
        /// Target for KeyMonitorStatusSN; null on sinks created for the other three events.
        /// </summary>
        public IHardwareTestEvents_KeyMonitorStatusSNEventHandler m_KeyMonitorStatusSNDelegate;
        
        /// <summary>
        /// Advise cookie for this sink, stored by the provider and handed back to Unadvise when the
        /// matching handler is removed.
        /// </summary>
        public int m_dwCookie;
        
        /// <summary>
        /// Method KeyTestStatus.
        /// </summary>
        public void KeyTestStatus(string baseTag, int keyId, string status) {
            // Every advised sink receives every event, and a sink created for another of the four
            // events has this delegate null, so the call is skipped.
            if ((this.m_KeyTestStatusDelegate != null)) {
                this.m_KeyTestStatusDelegate(baseTag, keyId, status);
            }
        }
        
        /// <summary>
        /// Method KeyMonitorStatus.
        /// </summary>
        public void KeyMonitorStatus(string baseTag, int keyId, int mode, int status, double time, int value) {
            // Forwards only when this sink was registered for KeyMonitorStatus.
            if ((this.m_KeyMonitorStatusDelegate != null)) {
                this.m_KeyMonitorStatusDelegate(baseTag, keyId, mode, status, time, value);
            }
        }
        
        /// <summary>
        /// Method KeyTestStatusSN.
        /// </summary>
        public void KeyTestStatusSN(string baseTag, string keySN, string status, double time) {
            // Forwards only when this sink was registered for KeyTestStatusSN.
            if ((this.m_KeyTestStatusSNDelegate != null)) {
                this.m_KeyTestStatusSNDelegate(baseTag, keySN, status, time);
            }
        }
        
        /// <summary>
        /// Method KeyMonitorStatusSN.
        /// </summary>
        public void KeyMonitorStatusSN(string baseTag, string keySN, int mode, int status, double time, int value, double timeStamp) {
            // Forwards only when this sink was registered for KeyMonitorStatusSN.
            if ((this.m_KeyMonitorStatusSNDelegate != null)) {
                this.m_KeyMonitorStatusSNDelegate(baseTag, keySN, mode, status, time, value, timeStamp);
            }
        }
        
        /// <summary>
        /// Internal so that the provider alone creates sinks; it then sets the cookie and one of
        /// the four delegates.
        /// </summary>
        internal IHardwareTestEvents_SinkHelper() {
            this.m_dwCookie = 0;
            this.m_KeyTestStatusDelegate = null;
            this.m_KeyMonitorStatusDelegate = null;
            this.m_KeyTestStatusSNDelegate = null;
            this.m_KeyMonitorStatusSNDelegate = null;
        }
    }
    
    /// <summary>
    /// IHardwareTestEvents_EventProvider.
    /// </summary>
    internal sealed partial class IHardwareTestEvents_EventProvider : IHardwareTestEvents_Event, System.IDisposable {
        
        /// <summary>
        /// Kept from construction so Init can find the connection point again after a full release.
        /// </summary>
        private System.Runtime.InteropServices.ComTypes.IConnectionPointContainer m_ConnectionPointContainer;
        
        /// <summary>
        /// One entry per added handler across all four events; null before the first add and after
        /// the last removal.
        /// </summary>
        private System.Collections.ArrayList m_aEventSinkHelpers;
        
        /// <summary>
        /// Null means disconnected; the add methods check it to trigger Init.
        /// </summary>
        private System.Runtime.InteropServices.ComTypes.IConnectionPoint m_ConnectionPoint;
        
        /// <summary>
        /// Finds the connection point for this event interface and resets the sink list; it runs
        /// under the caller's lock.
        /// </summary>
        private void Init() {
            System.Runtime.InteropServices.ComTypes.IConnectionPoint tmp = null;
            // 16-byte interface ID of the outgoing event interface, passed by ref to
            // FindConnectionPoint.
            System.Guid tmp0 = new System.Guid(new byte[] {
                        218,
                        133,
                        229,
                        79,
                        24,
                        91,
                        28,
                        73,
                        147,
                        86,
                        24,
                        26,
                        216,
                        225,
                        66,
                        199});
            // A failure HRESULT here surfaces as an exception, leaving the provider disconnected.
            this.m_ConnectionPointContainer.FindConnectionPoint(ref tmp0, out tmp);
            this.m_ConnectionPoint = tmp;
            this.m_aEventSinkHelpers = new System.Collections.ArrayList();
        }
        
        /// <summary>
        /// Add Method.
        /// </summary>
        public void add_KeyTestStatus(IHardwareTestEvents_KeyTestStatusEventHandler handler) {
            try {
                // The provider instance is the lock for all add and remove calls.
                System.Threading.Monitor.Enter(this);
                // Connects on first use or after the last sink was removed.
                if ((this.m_ConnectionPoint == null)) {
                    this.Init();
                }
                // A separate sink per handler; adding the same handler twice registers it twice.
                IHardwareTestEvents_SinkHelper tmp = new IHardwareTestEvents_SinkHelper();
                int tmp0 = 0;
                // Advise hands back the cookie for this registration.
                this.m_ConnectionPoint.Advise(tmp, out tmp0);
                tmp.m_dwCookie = tmp0;
                tmp.m_KeyTestStatusDelegate = handler;
                // The sink is listed only after Advise succeeds.
                this.m_aEventSinkHelpers.Add(tmp);
            }
            finally {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Remove Method.
        /// </summary>
        public void remove_KeyTestStatus(IHardwareTestEvents_KeyTestStatusEventHandler handler) {
            try {
                System.Threading.Monitor.Enter(this);
                // Nothing to remove when the list is null.
                if ((this.m_aEventSinkHelpers != null)) {
                    // Count before removal; it decides below whether any sinks remain.
                    int tmp = this.m_aEventSinkHelpers.Count;
                    int i = 0;
                    for (; (i < tmp); i = (i + 1)) {
                        IHardwareTestEvents_SinkHelper tmp0 = ((IHardwareTestEvents_SinkHelper)(this.m_aEventSinkHelpers[i]));
                        // First sink with an equal KeyTestStatus delegate is removed; sinks for
                        // other events have null here and never match.
                        if ((((tmp0.m_KeyTestStatusDelegate != null) 
                                    && tmp0.m_KeyTestStatusDelegate.Equals(handler)) 
                                    != false)) {
                            this.m_aEventSinkHelpers.RemoveAt(i);
                            this.m_ConnectionPoint.Unadvise(tmp0.m_dwCookie);
                            // With 2 sinks listed, tmp is 2, so one stays advised and the
                            // connection is kept; with 1, the code disconnects.
                            if ((tmp > 1)) {
                                break;
                            }
                            // Last sink removed: release the connection point and clear state so a
                            // later add reconnects through Init.
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
                            break;
                        }
                    }
                }
            }
            finally {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Add Method.
        /// </summary>
        public void add_KeyMonitorStatus(IHardwareTestEvents_KeyMonitorStatusEventHandler handler) {
            try {
                // Same pattern as add_KeyTestStatus, storing a KeyMonitorStatus delegate on the
                // new sink.
                System.Threading.Monitor.Enter(this);
                if ((this.m_ConnectionPoint == null)) {
                    this.Init();
                }
                IHardwareTestEvents_SinkHelper tmp = new IHardwareTestEvents_SinkHelper();
                int tmp0 = 0;
                this.m_ConnectionPoint.Advise(tmp, out tmp0);
                tmp.m_dwCookie = tmp0;
                tmp.m_KeyMonitorStatusDelegate = handler;
                this.m_aEventSinkHelpers.Add(tmp);
            }
            finally {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Remove Method.
        /// </summary>
        public void remove_KeyMonitorStatus(IHardwareTestEvents_KeyMonitorStatusEventHandler handler) {
            try {
                System.Threading.Monitor.Enter(this);
                if ((this.m_aEventSinkHelpers != null)) {
                    int tmp = this.m_aEventSinkHelpers.Count;
                    int i = 0;
                    for (; (i < tmp); i = (i + 1)) {
                        IHardwareTestEvents_SinkHelper tmp0 = ((IHardwareTestEvents_SinkHelper)(this.m_aEventSinkHelpers[i]));
                        // Matches on the KeyMonitorStatus delegate, removing only the first equal
                        // one.
                        if ((((tmp0.m_KeyMonitorStatusDelegate != null) 
                                    && tmp0.m_KeyMonitorStatusDelegate.Equals(handler)) 
                                    != false)) {
                            this.m_aEventSinkHelpers.RemoveAt(i);
                            this.m_ConnectionPoint.Unadvise(tmp0.m_dwCookie);
                            // More than one sink before removal means the shared connection stays
                            // open for the rest.
                            if ((tmp > 1)) {
                                break;
                            }
                            // No sinks left, so the connection point is released and the provider
                            // resets to unconnected.
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
                            break;
                        }
                    }
                }
            }
            finally {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Add Method.
        /// </summary>
        public void add_KeyTestStatusSN(IHardwareTestEvents_KeyTestStatusSNEventHandler handler) {
            try {
                // Same pattern, storing a KeyTestStatusSN delegate.
                System.Threading.Monitor.Enter(this);
                if ((this.m_ConnectionPoint == null)) {
                    this.Init();
                }
                IHardwareTestEvents_SinkHelper tmp = new IHardwareTestEvents_SinkHelper();
                int tmp0 = 0;
                this.m_ConnectionPoint.Advise(tmp, out tmp0);
                tmp.m_dwCookie = tmp0;
                tmp.m_KeyTestStatusSNDelegate = handler;
                this.m_aEventSinkHelpers.Add(tmp);
            }
            finally {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Remove Method.
        /// </summary>
        public void remove_KeyTestStatusSN(IHardwareTestEvents_KeyTestStatusSNEventHandler handler) {
            try {
                System.Threading.Monitor.Enter(this);
                if ((this.m_aEventSinkHelpers != null)) {
                    int tmp = this.m_aEventSinkHelpers.Count;
                    int i = 0;
                    for (; (i < tmp); i = (i + 1)) {
                        IHardwareTestEvents_SinkHelper tmp0 = ((IHardwareTestEvents_SinkHelper)(this.m_aEventSinkHelpers[i]));
                        // Matches on the KeyTestStatusSN delegate; the scan stops at the first
                        // hit.
                        if ((((tmp0.m_KeyTestStatusSNDelegate != null) 
                                    && tmp0.m_KeyTestStatusSNDelegate.Equals(handler)) 
                                    != false)) {
                            this.m_aEventSinkHelpers.RemoveAt(i);
                            this.m_ConnectionPoint.Unadvise(tmp0.m_dwCookie);
                            if ((tmp > 1)) {
                                break;
                            }
                            // Disconnects only when the removed sink was the last one of any of
                            // the four events.
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
                            break;
                        }
                    }
                }
            }
            finally {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Add Method.
        /// </summary>
        public void add_KeyMonitorStatusSN(IHardwareTestEvents_KeyMonitorStatusSNEventHandler handler) {
            try {
                // Same pattern, storing a KeyMonitorStatusSN delegate.
                System.Threading.Monitor.Enter(this);
                if ((this.m_ConnectionPoint == null)) {
                    this.Init();
                }
                IHardwareTestEvents_SinkHelper tmp = new IHardwareTestEvents_SinkHelper();
                int tmp0 = 0;
                this.m_ConnectionPoint.Advise(tmp, out tmp0);
                tmp.m_dwCookie = tmp0;
                tmp.m_KeyMonitorStatusSNDelegate = handler;
                this.m_aEventSinkHelpers.Add(tmp);
            }
            finally {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Remove Method.
        /// </summary>
        public void remove_KeyMonitorStatusSN(IHardwareTestEvents_KeyMonitorStatusSNEventHandler handler) {
            try {
                System.Threading.Monitor.Enter(this);
                if ((this.m_aEventSinkHelpers != null)) {
                    int tmp = this.m_aEventSinkHelpers.Count;
                    int i = 0;
                    for (; (i < tmp); i = (i + 1)) {
                        IHardwareTestEvents_SinkHelper tmp0 = ((IHardwareTestEvents_SinkHelper)(this.m_aEventSinkHelpers[i]));
                        // Matches on the KeyMonitorStatusSN delegate; the scan stops at the first
                        // hit.
                        if ((((tmp0.m_KeyMonitorStatusSNDelegate != null) 
                                    && tmp0.m_KeyMonitorStatusSNDelegate.Equals(handler)) 
                                    != false)) {
                            this.m_aEventSinkHelpers.RemoveAt(i);
                            this.m_ConnectionPoint.Unadvise(tmp0.m_dwCookie);
                            if ((tmp > 1)) {
                                break;
                            }
                            // Disconnects when the list held only this sink.
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
                            break;
                        }
                    }
                }
            }
            finally {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Constructor.
        /// </summary>
        public IHardwareTestEvents_EventProvider(object container) {
            // Cast throws InvalidCastException unless the object implements
            // IConnectionPointContainer; connecting waits for the first add.
            this.m_ConnectionPointContainer = ((System.Runtime.InteropServices.ComTypes.IConnectionPointContainer)(container));
        }
        
        /// <summary>
        /// Runs any Finalize override through reflection, then keeps the runtime from calling the
        /// finalizer again.
        /// </summary>
        public void Dispose() {
            typeof(object).GetMethod("Finalize", System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.NonPublic).Invoke(this, null);
            System.GC.SuppressFinalize(this);
        }
    }
}
namespace TorteNix {
    
    /// <summary>
    /// IBatchVoteEvents_SinkHelper.
    /// </summary>
    [System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)]
    [System.Runtime.InteropServices.TypeLibType(System.Runtime.InteropServices.TypeLibTypeFlags.FHidden)]
    public sealed class IBatchVoteEvents_SinkHelper : IBatchVoteEvents {
        
        /// <summary>
        /// Target for KeyStatus; set only when the sink comes from add_KeyStatus.
        /// </summary>
        public IBatchVoteEvents_KeyStatusEventHandler m_KeyStatusDelegate;
        
        /// <summary>
        /// Target for DataDownload; set only when the sink comes from add_DataDownload.
        /// </summary>
        public IBatchVoteEvents_DataDownloadEventHandler m_DataDownloadDelegate;
        
        /// <summary>
        /// Advise cookie, used by the matching remove method to unadvise this sink.
        /// </summary>
        public int m_dwCookie;
        
        /// <summary>
        /// Method KeyStatus.
        /// </summary>
        public void KeyStatus(string baseTag, int mode, int status, string SN) {
            // Sinks created for DataDownload also receive KeyStatus calls, and this null check
            // drops them.
            if ((this.m_KeyStatusDelegate != null)) {
                this.m_KeyStatusDelegate(baseTag, mode, status, SN);
            }
        }
        
        /// <summary>
        /// Method DataDownload.
        /// </summary>
        public void DataDownload(int status, int percent, string SN) {
            // Sinks created for KeyStatus have this delegate null, so DataDownload calls stop
            // here.
            if ((this.m_DataDownloadDelegate != null)) {
                this.m_DataDownloadDelegate(status, percent, SN);
            }
        }
        
        /// <summary>
        /// Starts with no cookie and no delegates; the provider sets the cookie and one delegate
        /// after Advise.
        /// </summary>
        internal IBatchVoteEvents_SinkHelper() {
            this.m_dwCookie = 0;
            this.m_KeyStatusDelegate = null;
            this.m_DataDownloadDelegate = null;
        }
    }
    
    /// <summary>
    /// IBatchVoteEvents_EventProvider.
    /// </summary>
    internal sealed partial class IBatchVoteEvents_EventProvider : IBatchVoteEvents_Event, System.IDisposable {
        
        /// <summary>
        /// Used only to locate the connection point, on the first add and after each full release.
        /// </summary>
        private System.Runtime.InteropServices.ComTypes.IConnectionPointContainer m_ConnectionPointContainer;
        
        /// <summary>
        /// Sinks for both events in one list; null when disconnected.
        /// </summary>
        private System.Collections.ArrayList m_aEventSinkHelpers;
        
        /// <summary>
        /// Null until Init and again after the last removal.
        /// </summary>
        private System.Runtime.InteropServices.ComTypes.IConnectionPoint m_ConnectionPoint;
        
        /// <summary>
        /// Looks up the connection point and starts an empty list; the add methods call it under
        /// the lock.
        /// </summary>
        private void Init() {
            System.Runtime.InteropServices.ComTypes.IConnectionPoint tmp = null;
            // 16-byte interface ID of the outgoing event interface for FindConnectionPoint.
            System.Guid tmp0 = new System.Guid(new byte[] {
                        36,
                        28,
                        217,
                        40,
                        204,
                        52,
                        107,
                        68,
                        150,
                        163,
                        122,
                        112,
                        114,
                        11,
                        236,
                        3});
            this.m_ConnectionPointContainer.FindConnectionPoint(ref tmp0, out tmp);
            this.m_ConnectionPoint = tmp;
            this.m_aEventSinkHelpers = new System.Collections.ArrayList();
        }
        
        /// <summary>
        /// Add Method.
        /// </summary>
        public void add_KeyStatus(IBatchVoteEvents_KeyStatusEventHandler handler) {
            try {
                // Serializes subscription changes on this provider instance.
                System.Threading.Monitor.Enter(this);
                if ((this.m_ConnectionPoint == null)) {
                    this.Init();
                }
                // One new sink per call; duplicates produce duplicate callbacks.
                IBatchVoteEvents_SinkHelper tmp = new IBatchVoteEvents_SinkHelper();
                int tmp0 = 0;
                this.m_ConnectionPoint.Advise(tmp, out tmp0);
                tmp.m_dwCookie = tmp0;
                tmp.m_KeyStatusDelegate = handler;
                // The sink is kept only after a successful Advise, paired with its cookie.
                this.m_aEventSinkHelpers.Add(tmp);
            }
            finally {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Remove Method.
        /// </summary>
        public void remove_KeyStatus(IBatchVoteEvents_KeyStatusEventHandler handler) {
            try {
                System.Threading.Monitor.Enter(this);
                if ((this.m_aEventSinkHelpers != null)) {
                    // tmp is the count before removal; 1 means this removal empties the list.
                    int tmp = this.m_aEventSinkHelpers.Count;
                    int i = 0;
                    for (; (i < tmp); i = (i + 1)) {
                        IBatchVoteEvents_SinkHelper tmp0 = ((IBatchVoteEvents_SinkHelper)(this.m_aEventSinkHelpers[i]));
                        // Removes the first sink whose KeyStatus delegate equals the handler.
                        if ((((tmp0.m_KeyStatusDelegate != null) 
                                    && tmp0.m_KeyStatusDelegate.Equals(handler)) 
                                    != false)) {
                            this.m_aEventSinkHelpers.RemoveAt(i);
                            this.m_ConnectionPoint.Unadvise(tmp0.m_dwCookie);
                            if ((tmp > 1)) {
                                break;
                            }
                            // Releases the connection point and nulls both fields, so the next add
                            // calls Init again.
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
                            break;
                        }
                    }
                }
            }
            finally {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Add Method.
        /// </summary>
        public void add_DataDownload(IBatchVoteEvents_DataDownloadEventHandler handler) {
            try {
                // Same pattern, creating a sink that carries a DataDownload delegate.
                System.Threading.Monitor.Enter(this);
                if ((this.m_ConnectionPoint == null)) {
                    this.Init();
                }
                IBatchVoteEvents_SinkHelper tmp = new IBatchVoteEvents_SinkHelper();
                int tmp0 = 0;
                this.m_ConnectionPoint.Advise(tmp, out tmp0);
                tmp.m_dwCookie = tmp0;
                tmp.m_DataDownloadDelegate = handler;
                this.m_aEventSinkHelpers.Add(tmp);
            }
            finally {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Remove Method.
        /// </summary>
        public void remove_DataDownload(IBatchVoteEvents_DataDownloadEventHandler handler) {
            try {
                System.Threading.Monitor.Enter(this);
                if ((this.m_aEventSinkHelpers != null)) {
                    int tmp = this.m_aEventSinkHelpers.Count;
                    int i = 0;
                    for (; (i < tmp); i = (i + 1)) {
                        IBatchVoteEvents_SinkHelper tmp0 = ((IBatchVoteEvents_SinkHelper)(this.m_aEventSinkHelpers[i]));
                        // Removes the first sink whose DataDownload delegate equals the handler.
                        if ((((tmp0.m_DataDownloadDelegate != null) 
                                    && tmp0.m_DataDownloadDelegate.Equals(handler)) 
                                    != false)) {
                            this.m_aEventSinkHelpers.RemoveAt(i);
                            this.m_ConnectionPoint.Unadvise(tmp0.m_dwCookie);
                            if ((tmp > 1)) {
                                break;
                            }
                            // Last sink gone: disconnect and reset.
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
                            break;
                        }
                    }
                }
            }
            finally {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Constructor.
        /// </summary>
        public IBatchVoteEvents_EventProvider(object container) {
            // Throws InvalidCastException if the object lacks IConnectionPointContainer;
            // connection happens on the first add.
            this.m_ConnectionPointContainer = ((System.Runtime.InteropServices.ComTypes.IConnectionPointContainer)(container));
        }
        
        /// <summary>
        /// Invokes any Finalize override by reflection, then suppresses the runtime's finalizer
        /// call.
        /// </summary>
        public void Dispose() {
            typeof(object).GetMethod("Finalize", System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.NonPublic).Invoke(this, null);
            System.GC.SuppressFinalize(this);
        }
    }
}
namespace TorteNix {
    
    /// <summary>
    /// ISignInEvents_SinkHelper.
    /// </summary>
    [System.Runtime.InteropServices.TypeLibType(System.Runtime.InteropServices.TypeLibTypeFlags.FHidden)]
    [System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)]
    public sealed class ISignInEvents_SinkHelper : ISignInEvents {
        
        /// <summary>
        /// KeyStatus target; each sign-in event has its own delegate field, and a null one makes
        /// that event a no-op on this sink.
        /// </summary>
        public ISignInEvents_KeyStatusEventHandler m_KeyStatusDelegate;
        
        public ISignInEvents_KeyAuthorizeEventHandler m_KeyAuthorizeDelegate;
        
        public ISignInEvents_BackgroundSignInStatusEventHandler m_BackgroundSignInStatusDelegate;
        
        public ISignInEvents_KeyPressStatusEventHandler m_KeyPressStatusDelegate;
        
        public ISignInEvents_KeyLoginStatusEventHandler m_KeyLoginStatusDelegate;
        
        public ISignInEvents_DynamicIDEventHandler m_DynamicIDDelegate;
        
        public ISignInEvents_KeyLoginHardInfoEventHandler m_KeyLoginHardInfoDelegate;
        
        public ISignInEvents_KeyAuthorizeSNEventHandler m_KeyAuthorizeSNDelegate;
        
        public ISignInEvents_KeyLoginStatusSNEventHandler m_KeyLoginStatusSNDelegate;
        
        public ISignInEvents_KeyStatusSNEventHandler m_KeyStatusSNDelegate;
        
        public ISignInEvents_KeyLoginInfoSNEventHandler m_KeyLoginInfoSNDelegate;
        
        /// <summary>
        /// Advise cookie identifying this sink's registration at the connection point; 0 until set.
        /// </summary>
        public int m_dwCookie;
        
        /// <summary>
        /// Method KeyStatus.
        /// </summary>
        public void KeyStatus(string baseTag, int mode, int status, string SN) {
            // Each of the eleven methods checks its own delegate first, so a sink set up for one
            // event silently ignores the others.
            if ((this.m_KeyStatusDelegate != null)) {
                this.m_KeyStatusDelegate(baseTag, mode, status, SN);
            }
        }
        
        /// <summary>
        /// Method KeyAuthorize.
        /// </summary>
        public void KeyAuthorize(string baseTag, int status, int selected) {
            // KeyAuthorize reaches the handler only when its delegate is set.
            if ((this.m_KeyAuthorizeDelegate != null)) {
                this.m_KeyAuthorizeDelegate(baseTag, status, selected);
            }
        }
        
        /// <summary>
        /// Method BackgroundSignInStatus.
        /// </summary>
        public void BackgroundSignInStatus(string baseTag, int status) {
            // BackgroundSignInStatus reaches the handler only when its delegate is set.
            if ((this.m_BackgroundSignInStatusDelegate != null)) {
                this.m_BackgroundSignInStatusDelegate(baseTag, status);
            }
        }
        
        /// <summary>
        /// Method KeyPressStatus.
        /// </summary>
        public void KeyPressStatus(string baseTag, int status, string SN, double time) {
            // KeyPressStatus reaches the handler only when its delegate is set.
            if ((this.m_KeyPressStatusDelegate != null)) {
                this.m_KeyPressStatusDelegate(baseTag, status, SN, time);
            }
        }
        
        /// <summary>
        /// Method KeyLoginStatus.
        /// </summary>
        public void KeyLoginStatus(string baseTag, int mode, int status, string SN) {
            // KeyLoginStatus reaches the handler only when its delegate is set.
            if ((this.m_KeyLoginStatusDelegate != null)) {
                this.m_KeyLoginStatusDelegate(baseTag, mode, status, SN);
            }
        }
        
        /// <summary>
        /// Method DynamicID.
        /// </summary>
        public void DynamicID(string baseTag, int status, string SN, int id) {
            // DynamicID reaches the handler only when its delegate is set.
            if ((this.m_DynamicIDDelegate != null)) {
                this.m_DynamicIDDelegate(baseTag, status, SN, id);
            }
        }
        
        /// <summary>
        /// Method KeyLoginHardInfo.
        /// </summary>
        public void KeyLoginHardInfo(string baseTag, int mode, int status, int mask, int id, string SN) {
            // KeyLoginHardInfo passes mask and id through unchanged when its delegate is set.
            if ((this.m_KeyLoginHardInfoDelegate != null)) {
                this.m_KeyLoginHardInfoDelegate(baseTag, mode, status, mask, id, SN);
            }
        }
        
        /// <summary>
        /// Method KeyAuthorizeSN.
        /// </summary>
        public void KeyAuthorizeSN(string baseTag, int status, string SN, int selected) {
            // KeyAuthorizeSN reaches the handler only when its delegate is set.
            if ((this.m_KeyAuthorizeSNDelegate != null)) {
                this.m_KeyAuthorizeSNDelegate(baseTag, status, SN, selected);
            }
        }
        
        /// <summary>
        /// Method KeyLoginStatusSN.
        /// </summary>
        public void KeyLoginStatusSN(string baseTag, int mode, string SN, int status, string IP) {
            // KeyLoginStatusSN keeps the source's argument order (mode, SN, status, IP) when
            // forwarding.
            if ((this.m_KeyLoginStatusSNDelegate != null)) {
                this.m_KeyLoginStatusSNDelegate(baseTag, mode, SN, status, IP);
            }
        }
        
        /// <summary>
        /// Method KeyStatusSN.
        /// </summary>
        public void KeyStatusSN(string baseTag, string SN, string boxSN, double time) {
            // KeyStatusSN reaches the handler only when its delegate is set.
            if ((this.m_KeyStatusSNDelegate != null)) {
                this.m_KeyStatusSNDelegate(baseTag, SN, boxSN, time);
            }
        }
        
        /// <summary>
        /// Method KeyLoginInfoSN.
        /// </summary>
        public void KeyLoginInfoSN(string baseTag, string SN, int mode, int status, int mask, int id, string IP, double time) {
            // KeyLoginInfoSN forwards all eight arguments in the same order when its delegate is
            // set.
            if ((this.m_KeyLoginInfoSNDelegate != null)) {
                this.m_KeyLoginInfoSNDelegate(baseTag, SN, mode, status, mask, id, IP, time);
            }
        }
        
        /// <summary>
        /// Internal constructor: the cookie starts at 0 and all eleven delegates start null until
        /// the creating code sets one.
        /// </summary>
        internal ISignInEvents_SinkHelper() {
            this.m_dwCookie = 0;
            this.m_KeyStatusDelegate = null;
            this.m_KeyAuthorizeDelegate = null;
            this.m_BackgroundSignInStatusDelegate = null;
            this.m_KeyPressStatusDelegate = null;
            this.m_KeyLoginStatusDelegate = null;
            this.m_DynamicIDDelegate = null;
            this.m_KeyLoginHardInfoDelegate = null;
            this.m_KeyAuthorizeSNDelegate = null;
            this.m_KeyLoginStatusSNDelegate = null;
            this.m_KeyStatusSNDelegate = null;
            this.m_KeyLoginInfoSNDelegate = null;
        }
    }
}
