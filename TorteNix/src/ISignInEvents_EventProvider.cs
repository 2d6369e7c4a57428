/*
 * Turns a COM sign-in source's events into .NET delegate calls for eleven event kinds that share
 * one connection point and one helper list. The first add of any kind finds the connection point
 * through Init. Each add wraps its handler in a new sink helper, advises the point with it and
 * stores the helper with its cookie. A remove unadvises the first helper whose field for that kind
 * equals the handler; if that was the only helper of any kind, it releases the point and drops the
 * list, so the next add starts again from Init. Every add and remove runs under a lock on the
 * provider.
 */
using TorteNix;
using System;
using System.Collections;
using System.Runtime.InteropServices;
using System.Runtime.InteropServices.ComTypes;

namespace TorteNix {
    internal sealed partial class ISignInEvents_EventProvider : ISignInEvents_Event, IDisposable {
        /// <summary>
        /// Set once by the constructor and read only by Init, which looks up the connection point
        /// through it.
        /// </summary>
        IConnectionPointContainer m_ConnectionPointContainer;
        /// <summary>
        /// Holds one sink helper per successful add, of any of the eleven event kinds; it is null
        /// before the first add and again after the last helper is removed.
        /// </summary>
        ArrayList m_aEventSinkHelpers;
        /// <summary>
        /// Null means the point has not been looked up yet or has already been released, and each
        /// add tests it to decide whether to call Init.
        /// </summary>
        private IConnectionPoint m_ConnectionPoint;

        /// <summary>
        /// Looks up the connection point for the event interface identified by the bytes below and
        /// starts an empty helper list. Callers hold the lock and have seen a null connection
        /// point, so Init never overwrites a live one.
        /// </summary>
        private void Init()
        {
            IConnectionPoint pConnectionPoint = null;
            Guid tmp_guid = new Guid(new byte[] {
                0x22, 0x4d, 0xbc, 0x9c, 0x54, 0x50, 0x94, 0x43, 0x80, 0x6f, 0x6e, 0xce, 0x13, 0x3c, 0x9, 0xff});
            // If this call throws, neither field is assigned, so the next add runs Init again.
            m_ConnectionPointContainer.FindConnectionPoint(ref tmp_guid, out pConnectionPoint);
            m_ConnectionPoint = pConnectionPoint;
            m_aEventSinkHelpers = new ArrayList();
        }

        /// <summary>
        /// Each add, for any event kind, creates its own helper and its own advise. Adding the same
        /// handler twice therefore yields two cookies and two calls per event until it is removed
        /// twice.
        /// </summary>
        public void add_KeyStatus(ISignInEvents_KeyStatusEventHandler h) {
            lock(this) 
            {
                if (m_ConnectionPoint == null) Init();
                ISignInEvents_SinkHelper helper = new ISignInEvents_SinkHelper();
                int cookie = 0;
                // Advise runs before the helper is stored, so if it throws the list is unchanged;
                // the cookie it returns is what the remove methods pass to Unadvise.
                m_ConnectionPoint.Advise((object) helper, out cookie);
                helper.m_dwCookie = cookie;
                // Only this event's field is filled on the helper, which lets each remove method
                // pick out helpers of its own kind in the shared list.
                helper.m_KeyStatusDelegate = h;
                m_aEventSinkHelpers.Add((object)helper);
            }
        }

        /// <summary>
        /// Removes at most one helper: the first in list order whose key-status delegate equals h
        /// by delegate equality (same target and method). An h that was never added, or a call
        /// before any add, changes nothing.
        /// </summary>
        public void remove_KeyStatus(ISignInEvents_KeyStatusEventHandler h) {
            lock(this) 
            {
                if (m_aEventSinkHelpers != null)            
                {
                    int cnt = m_aEventSinkHelpers.Count;
                    for(int i = 0; i < cnt; i++)
                    {
                        ISignInEvents_SinkHelper helper = (ISignInEvents_SinkHelper) m_aEventSinkHelpers[i];
                        // The add methods fill only one field per helper, so this test is what
                        // skips helpers that hold no key-status handler.
                        if (helper.m_KeyStatusDelegate != null && ((helper.m_KeyStatusDelegate.Equals(h))))
                        {
                            // The helper leaves the list before Unadvise runs, so the list no
                            // longer holds it even if Unadvise throws.
                            m_aEventSinkHelpers.RemoveAt(i);
                            m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                            // cnt counts helpers of every kind before removal, so the point is
                            // released only when this was the sole helper. With one KeyStatus and
                            // one DynamicID handler, removing either one keeps the connection
                            // point.
                            if (cnt == 1) 
                            {
                                Marshal.ReleaseComObject((object)m_ConnectionPoint);
                                m_ConnectionPoint = null;
                                m_aEventSinkHelpers = null;
                            }
                            // Stopping here is also required because RemoveAt shifted later
                            // entries down while cnt was not reduced.
                            break;
                        }
                    }
                }
            }
        }
        
        /// <summary>
        /// Same steps as add_KeyStatus, with the handler placed in the key-authorize field of a
        /// fresh helper on the shared connection point.
        /// </summary>
        public void add_KeyAuthorize(ISignInEvents_KeyAuthorizeEventHandler h) {
            lock(this) 
            {
                if (m_ConnectionPoint == null) Init();
                ISignInEvents_SinkHelper helper = new ISignInEvents_SinkHelper();
                int cookie = 0;
                m_ConnectionPoint.Advise((object) helper, out cookie);
                helper.m_dwCookie = cookie;
                helper.m_KeyAuthorizeDelegate = h;
                m_aEventSinkHelpers.Add((object)helper);
            }
        }

        public void remove_KeyAuthorize(ISignInEvents_KeyAuthorizeEventHandler h) {
            lock(this) 
            {
                if (m_aEventSinkHelpers != null)            
                {
                    int cnt = m_aEventSinkHelpers.Count;
                    for(int i = 0; i < cnt; i++)
                    {
                        ISignInEvents_SinkHelper helper = (ISignInEvents_SinkHelper) m_aEventSinkHelpers[i];
                        // Example: after KeyAuthorize adds of A then B, removing A matches index 0
                        // with cnt 2, so B stays advised and the connection point is kept;
                        // removing B next sees cnt 1 and releases it.
                        if (helper.m_KeyAuthorizeDelegate != null && ((helper.m_KeyAuthorizeDelegate.Equals(h))))
                        {
                            m_aEventSinkHelpers.RemoveAt(i);
                            m_ConnectionPoint.Unadvise(helper.m_dwCookie);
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
        
        /// <summary>
        /// Because of the lock, two threads adding at once cannot both see a null connection point
        /// and both run Init.
        /// </summary>
        public void add_BackgroundSignInStatus(ISignInEvents_BackgroundSignInStatusEventHandler h) {
            lock(this) 
            {
                if (m_ConnectionPoint == null) Init();
                ISignInEvents_SinkHelper helper = new ISignInEvents_SinkHelper();
                int cookie = 0;
                m_ConnectionPoint.Advise((object) helper, out cookie);
                helper.m_dwCookie = cookie;
                helper.m_BackgroundSignInStatusDelegate = h;
                m_aEventSinkHelpers.Add((object)helper);
            }
        }

        /// <summary>
        /// Shares the lock with the adds, so no add can see the connection point between its
        /// release and the reset to null.
        /// </summary>
        public void remove_BackgroundSignInStatus(ISignInEvents_BackgroundSignInStatusEventHandler h) {
            lock(this) 
            {
                if (m_aEventSinkHelpers != null)            
                {
                    int cnt = m_aEventSinkHelpers.Count;
                    for(int i = 0; i < cnt; i++)
                    {
                        ISignInEvents_SinkHelper helper = (ISignInEvents_SinkHelper) m_aEventSinkHelpers[i];
                        if (helper.m_BackgroundSignInStatusDelegate != null && ((helper.m_BackgroundSignInStatusDelegate.Equals(h))))
                        {
                            m_aEventSinkHelpers.RemoveAt(i);
                            m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                            if (cnt == 1) 
                            {
                                Marshal.ReleaseComObject((object)m_ConnectionPoint);
                                // Nulling the point and the list together makes the next add run
                                // Init, which looks the point up again from the container.
                                m_ConnectionPoint = null;
                                m_aEventSinkHelpers = null;
                            }
                            break;
                        }
                    }
                }
            }
        }
        
        /// <summary>
        /// One helper per handler ties each cookie to exactly one delegate, so ending one advise
        /// never silences another handler.
        /// </summary>
        public void add_KeyPressStatus(ISignInEvents_KeyPressStatusEventHandler h) {
            lock(this) 
            {
                if (m_ConnectionPoint == null) Init();
                ISignInEvents_SinkHelper helper = new ISignInEvents_SinkHelper();
                int cookie = 0;
                m_ConnectionPoint.Advise((object) helper, out cookie);
                helper.m_dwCookie = cookie;
                helper.m_KeyPressStatusDelegate = h;
                m_aEventSinkHelpers.Add((object)helper);
            }
        }

        public void remove_KeyPressStatus(ISignInEvents_KeyPressStatusEventHandler h) {
            lock(this) 
            {
                if (m_aEventSinkHelpers != null)            
                {
                    int cnt = m_aEventSinkHelpers.Count;
                    for(int i = 0; i < cnt; i++)
                    {
                        ISignInEvents_SinkHelper helper = (ISignInEvents_SinkHelper) m_aEventSinkHelpers[i];
                        // Only the key-press-status field is compared; a helper stays in the list,
                        // and stays advised, until a remove for its own kind matches it.
                        if (helper.m_KeyPressStatusDelegate != null && ((helper.m_KeyPressStatusDelegate.Equals(h))))
                        {
                            m_aEventSinkHelpers.RemoveAt(i);
                            m_ConnectionPoint.Unadvise(helper.m_dwCookie);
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
        
        /// <summary>
        /// Fills only the key-login-status field; its cookie is stored on the same helper so that
        /// remove_KeyLoginStatus can end exactly this advise.
        /// </summary>
        public void add_KeyLoginStatus(ISignInEvents_KeyLoginStatusEventHandler h) {
            lock(this) 
            {
                if (m_ConnectionPoint == null) Init();
                ISignInEvents_SinkHelper helper = new ISignInEvents_SinkHelper();
                int cookie = 0;
                m_ConnectionPoint.Advise((object) helper, out cookie);
                helper.m_dwCookie = cookie;
                helper.m_KeyLoginStatusDelegate = h;
                m_aEventSinkHelpers.Add((object)helper);
            }
        }

        public void remove_KeyLoginStatus(ISignInEvents_KeyLoginStatusEventHandler h) {
            lock(this) 
            {
                if (m_aEventSinkHelpers != null)            
                {
                    int cnt = m_aEventSinkHelpers.Count;
                    for(int i = 0; i < cnt; i++)
                    {
                        ISignInEvents_SinkHelper helper = (ISignInEvents_SinkHelper) m_aEventSinkHelpers[i];
                        if (helper.m_KeyLoginStatusDelegate != null && ((helper.m_KeyLoginStatusDelegate.Equals(h))))
                        {
                            m_aEventSinkHelpers.RemoveAt(i);
                            // The cookie saved by the matching add tells the connection point
                            // which advise to end.
                            m_ConnectionPoint.Unadvise(helper.m_dwCookie);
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
        
        /// <summary>
        /// Like the other adds, it calls Init only when the shared connection point is null,
        /// whichever event kind first needed it.
        /// </summary>
        public void add_DynamicID(ISignInEvents_DynamicIDEventHandler h) {
            lock(this) 
            {
                if (m_ConnectionPoint == null) Init();
                ISignInEvents_SinkHelper helper = new ISignInEvents_SinkHelper();
                int cookie = 0;
                m_ConnectionPoint.Advise((object) helper, out cookie);
                helper.m_dwCookie = cookie;
                helper.m_DynamicIDDelegate = h;
                m_aEventSinkHelpers.Add((object)helper);
            }
        }

        public void remove_DynamicID(ISignInEvents_DynamicIDEventHandler h) {
            lock(this) 
            {
                if (m_aEventSinkHelpers != null)            
                {
                    int cnt = m_aEventSinkHelpers.Count;
                    for(int i = 0; i < cnt; i++)
                    {
                        ISignInEvents_SinkHelper helper = (ISignInEvents_SinkHelper) m_aEventSinkHelpers[i];
                        // Example: with three helpers of different kinds and the DynamicID one at
                        // index 2, this sees cnt 3, unadvises only that cookie and keeps the point
                        // for the other two.
                        if (helper.m_DynamicIDDelegate != null && ((helper.m_DynamicIDDelegate.Equals(h))))
                        {
                            m_aEventSinkHelpers.RemoveAt(i);
                            m_ConnectionPoint.Unadvise(helper.m_dwCookie);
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
        
        /// <summary>
        /// Adds a KeyLoginHardInfo handler the same way; the helper list then counts it toward the
        /// shared cnt used by every remove.
        /// </summary>
        public void add_KeyLoginHardInfo(ISignInEvents_KeyLoginHardInfoEventHandler h) {
            lock(this) 
            {
                if (m_ConnectionPoint == null) Init();
                ISignInEvents_SinkHelper helper = new ISignInEvents_SinkHelper();
                int cookie = 0;
                m_ConnectionPoint.Advise((object) helper, out cookie);
                helper.m_dwCookie = cookie;
                helper.m_KeyLoginHardInfoDelegate = h;
                m_aEventSinkHelpers.Add((object)helper);
            }
        }

        public void remove_KeyLoginHardInfo(ISignInEvents_KeyLoginHardInfoEventHandler h) {
            lock(this) 
            {
                if (m_aEventSinkHelpers != null)            
                {
                    int cnt = m_aEventSinkHelpers.Count;
                    for(int i = 0; i < cnt; i++)
                    {
                        ISignInEvents_SinkHelper helper = (ISignInEvents_SinkHelper) m_aEventSinkHelpers[i];
                        if (helper.m_KeyLoginHardInfoDelegate != null && ((helper.m_KeyLoginHardInfoDelegate.Equals(h))))
                        {
                            m_aEventSinkHelpers.RemoveAt(i);
                            m_ConnectionPoint.Unadvise(helper.m_dwCookie);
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
        
        /// <summary>
        /// Adds for the SN-suffixed kinds use the same shared list, so their helpers also count
        /// toward every remove's cnt.
        /// </summary>
        public void add_KeyAuthorizeSN(ISignInEvents_KeyAuthorizeSNEventHandler h) {
            lock(this) 
            {
                if (m_ConnectionPoint == null) Init();
                ISignInEvents_SinkHelper helper = new ISignInEvents_SinkHelper();
                int cookie = 0;
                m_ConnectionPoint.Advise((object) helper, out cookie);
                helper.m_dwCookie = cookie;
                helper.m_KeyAuthorizeSNDelegate = h;
                m_aEventSinkHelpers.Add((object)helper);
            }
        }

        public void remove_KeyAuthorizeSN(ISignInEvents_KeyAuthorizeSNEventHandler h) {
            lock(this) 
            {
                if (m_aEventSinkHelpers != null)            
                {
                    int cnt = m_aEventSinkHelpers.Count;
                    for(int i = 0; i < cnt; i++)
                    {
                        ISignInEvents_SinkHelper helper = (ISignInEvents_SinkHelper) m_aEventSinkHelpers[i];
                        // Under delegate equality, a new delegate built from the same method and
                        // target as the added one also matches.
                        if (helper.m_KeyAuthorizeSNDelegate != null && ((helper.m_KeyAuthorizeSNDelegate.Equals(h))))
                        {
                            m_aEventSinkHelpers.RemoveAt(i);
                            m_ConnectionPoint.Unadvise(helper.m_dwCookie);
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
        
        /// <summary>
        /// Fills only the key-login-status-SN field; a handler added here is removed only by
        /// remove_KeyLoginStatusSN, not by remove_KeyLoginStatus.
        /// </summary>
        public void add_KeyLoginStatusSN(ISignInEvents_KeyLoginStatusSNEventHandler h) {
            lock(this) 
            {
                if (m_ConnectionPoint == null) Init();
                ISignInEvents_SinkHelper helper = new ISignInEvents_SinkHelper();
                int cookie = 0;
                m_ConnectionPoint.Advise((object) helper, out cookie);
                helper.m_dwCookie = cookie;
                helper.m_KeyLoginStatusSNDelegate = h;
                m_aEventSinkHelpers.Add((object)helper);
            }
        }

        public void remove_KeyLoginStatusSN(ISignInEvents_KeyLoginStatusSNEventHandler h) {
            lock(this) 
            {
                if (m_aEventSinkHelpers != null)            
                {
                    int cnt = m_aEventSinkHelpers.Count;
                    for(int i = 0; i < cnt; i++)
                    {
                        ISignInEvents_SinkHelper helper = (ISignInEvents_SinkHelper) m_aEventSinkHelpers[i];
                        if (helper.m_KeyLoginStatusSNDelegate != null && ((helper.m_KeyLoginStatusSNDelegate.Equals(h))))
                        {
                            m_aEventSinkHelpers.RemoveAt(i);
                            m_ConnectionPoint.Unadvise(helper.m_dwCookie);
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
        
        /// <summary>
        /// If Advise throws, the lock statement still releases the lock and the new helper is not
        /// stored.
        /// </summary>
        public void add_KeyStatusSN(ISignInEvents_KeyStatusSNEventHandler h) {
            lock(this) 
            {
                if (m_ConnectionPoint == null) Init();
                ISignInEvents_SinkHelper helper = new ISignInEvents_SinkHelper();
                int cookie = 0;
                m_ConnectionPoint.Advise((object) helper, out cookie);
                helper.m_dwCookie = cookie;
                helper.m_KeyStatusSNDelegate = h;
                m_aEventSinkHelpers.Add((object)helper);
            }
        }

        public void remove_KeyStatusSN(ISignInEvents_KeyStatusSNEventHandler h) {
            lock(this) 
            {
                if (m_aEventSinkHelpers != null)            
                {
                    int cnt = m_aEventSinkHelpers.Count;
                    for(int i = 0; i < cnt; i++)
                    {
                        ISignInEvents_SinkHelper helper = (ISignInEvents_SinkHelper) m_aEventSinkHelpers[i];
                        if (helper.m_KeyStatusSNDelegate != null && ((helper.m_KeyStatusSNDelegate.Equals(h))))
                        {
                            m_aEventSinkHelpers.RemoveAt(i);
                            m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                            // Release happens only through this branch; removes that leave other
                            // helpers in place do not touch the connection point.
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
        
        /// <summary>
        /// Last of the eleven adds; it follows the same Init, Advise, store order as all the
        /// others.
        /// </summary>
        public void add_KeyLoginInfoSN(ISignInEvents_KeyLoginInfoSNEventHandler h) {
            lock(this) 
            {
                if (m_ConnectionPoint == null) Init();
                ISignInEvents_SinkHelper helper = new ISignInEvents_SinkHelper();
                int cookie = 0;
                m_ConnectionPoint.Advise((object) helper, out cookie);
                helper.m_dwCookie = cookie;
                helper.m_KeyLoginInfoSNDelegate = h;
                m_aEventSinkHelpers.Add((object)helper);
            }
        }

        public void remove_KeyLoginInfoSN(ISignInEvents_KeyLoginInfoSNEventHandler h) {
            lock(this) 
            {
                if (m_aEventSinkHelpers != null)            
                {
                    int cnt = m_aEventSinkHelpers.Count;
                    for(int i = 0; i < cnt; i++)
                    {
                        ISignInEvents_SinkHelper helper = (ISignInEvents_SinkHelper) m_aEventSinkHelpers[i];
                        // No helpers are examined after the break, so if h was added twice, the
                        // second helper stays advised until another remove call.
                        if (helper.m_KeyLoginInfoSNDelegate != null && ((helper.m_KeyLoginInfoSNDelegate.Equals(h))))
                        {
                            m_aEventSinkHelpers.RemoveAt(i);
                            m_ConnectionPoint.Unadvise(helper.m_dwCookie);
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
        
		/// <summary>
		/// Only casts and stores the container, so no COM lookup happens until the first add; the
		/// cast throws InvalidCastException if the object lacks IConnectionPointContainer.
		/// </summary>
		public ISignInEvents_EventProvider(object pContainer)
        {
            m_ConnectionPointContainer = (IConnectionPointContainer)pContainer;
        }
        
        /// <summary>
        /// Runs Finalize directly, then suppresses the finalizer so the collector does not run that
        /// cleanup a second time.
        /// </summary>
        public void Dispose()
        {
            Finalize();
            GC.SuppressFinalize(this);
        }
    }
}
