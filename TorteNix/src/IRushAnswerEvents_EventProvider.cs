/*
 * Lets managed code subscribe to a COM component's KeyStatus and KeyStatusSN events through
 * connection points. The constructor only keeps the container, and the first add call runs Init to
 * look up the connection point and create the helper list. Each add creates a sink helper,
 * registers it with Advise and stores its cookie. Each remove unadvises the first helper holding
 * an equal delegate and, after the last one goes, releases the connection point so that a later
 * add starts over. Every add and remove locks on the provider, which serializes access to the
 * three shared fields.
 */
namespace TorteNix
{
    using System;
    using System.Runtime.InteropServices;
    using System.Runtime.InteropServices.ComTypes;
    using System.Threading;

    internal sealed partial class IRushAnswerEvents_EventProvider : IRushAnswerEvents_Event, IDisposable
    {
        /// <summary>
        /// This field is set once by the constructor and is the only source of the connection
        /// point.
        /// </summary>
        private IConnectionPointContainer m_ConnectionPointContainer;
        /// <summary>
        /// It holds one sink helper per add call, whichever event that call served. It is null
        /// until Init runs and becomes null again after the last removal.
        /// </summary>
        private System.Collections.ArrayList m_aEventSinkHelpers;
        /// <summary>
        /// The add methods test this for null to decide whether Init must run, and the last removal
        /// resets it to null.
        /// </summary>
        private IConnectionPoint m_ConnectionPoint;

        /// <summary>
        /// The add methods call this under the lock whenever m_ConnectionPoint is null. In those
        /// cases the list is also null, so replacing it with an empty one loses no helpers.
        /// </summary>
        private void Init()
        {
            IConnectionPoint connectionPoint = null;
            // The IID is built from a fixed 16-byte array in the byte order that Guid's array
            // constructor expects, and it selects the event interface whose connection point is
            // requested.
            Guid iid = new Guid(new byte[] { 60, 100, 0x86, 0xe4, 6, 0xc7, 0xc7, 0x42, 0xa9, 0xd2, 0x23, 200, 0xc4, 0xb5, 0x6c, 0x16 });
            // The ComTypes FindConnectionPoint raises a failing HRESULT as an exception, which
            // aborts the add and leaves both fields as they were.
            this.m_ConnectionPointContainer.FindConnectionPoint(ref iid, out connectionPoint);
            this.m_ConnectionPoint = connectionPoint;
            this.m_aEventSinkHelpers = new System.Collections.ArrayList();
        }

        public void add_KeyStatus(IRushAnswerEvents_KeyStatusEventHandler theDelegate)
        {
            // Locking on this serializes the lazy Init and subscription changes with the matching
            // remove methods.
            Monitor.Enter(this);
            try
            {
                if (this.m_ConnectionPoint == null)
                {
                    this.Init();
                }
                // A fresh helper is made for every subscription, so adding the same delegate twice
                // creates two sinks and two cookies, and each needs its own remove call.
                IRushAnswerEvents_SinkHelper helper = new IRushAnswerEvents_SinkHelper();
                int pdwCookie = 0;
                // Advise registers the helper as a sink and outputs the cookie that Unadvise needs
                // later. The helper joins the list only after Advise returns.
                this.m_ConnectionPoint.Advise(helper, out pdwCookie);
                helper.m_dwCookie = pdwCookie;
                // remove_KeyStatus later finds this helper by comparing this field.
                helper.m_KeyStatusDelegate = theDelegate;
                this.m_aEventSinkHelpers.Add(helper);
            }
            finally
            {
                Monitor.Exit(this);
            }
        }

        public void add_KeyStatusSN(IRushAnswerEvents_KeyStatusSNEventHandler theDelegate)
        {
            Monitor.Enter(this);
            try
            {
                if (this.m_ConnectionPoint == null)
                {
                    this.Init();
                }
                IRushAnswerEvents_SinkHelper helper = new IRushAnswerEvents_SinkHelper();
                int pdwCookie = 0;
                this.m_ConnectionPoint.Advise(helper, out pdwCookie);
                helper.m_dwCookie = pdwCookie;
                // remove_KeyStatusSN later finds this helper by comparing this field.
                helper.m_KeyStatusSNDelegate = theDelegate;
                this.m_aEventSinkHelpers.Add(helper);
            }
            finally
            {
                Monitor.Exit(this);
            }
        }

        /// <summary>
        /// This does nothing when nothing is subscribed, because the list is null, or when no
        /// helper holds an equal delegate. Delegate Equals compares target and method, so a new
        /// delegate for the same object and method still matches.
        /// </summary>
        public void remove_KeyStatus(IRushAnswerEvents_KeyStatusEventHandler theDelegate)
        {
            Monitor.Enter(this);
            try
            {
                if (this.m_aEventSinkHelpers != null)
                {
                    int count = this.m_aEventSinkHelpers.Count;
                    // The loop ends at the first match, so each call removes one subscription, and
                    // the break keeps it from indexing into the shortened list.
                    for (int i = 0; i < count; i++)
                    {
                        IRushAnswerEvents_SinkHelper helper = (IRushAnswerEvents_SinkHelper) this.m_aEventSinkHelpers[i];
                        if ((helper.m_KeyStatusDelegate != null) && helper.m_KeyStatusDelegate.Equals(theDelegate))
                        {
                            this.m_aEventSinkHelpers.RemoveAt(i);
                            this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                            // count was read before RemoveAt. With two helpers, the first removal
                            // sees 2 and keeps the connection point, and the second sees 1 and
                            // releases it.
                            if (count <= 1)
                            {
                                // Nulling both fields makes the next add run Init again and obtain
                                // a fresh connection point.
                                Marshal.ReleaseComObject(this.m_ConnectionPoint);
                                this.m_ConnectionPoint = null;
                                this.m_aEventSinkHelpers = null;
                            }
                            break;
                        }
                    }
                }
            }
            finally
            {
                Monitor.Exit(this);
            }
        }

        /// <summary>
        /// This mirrors remove_KeyStatus but matches on the KeyStatusSN field, so helpers whose
        /// KeyStatusSN delegate is null are passed over.
        /// </summary>
        public void remove_KeyStatusSN(IRushAnswerEvents_KeyStatusSNEventHandler theDelegate)
        {
            Monitor.Enter(this);
            try
            {
                if (this.m_aEventSinkHelpers != null)
                {
                    int count = this.m_aEventSinkHelpers.Count;
                    for (int i = 0; i < count; i++)
                    {
                        IRushAnswerEvents_SinkHelper helper = (IRushAnswerEvents_SinkHelper) this.m_aEventSinkHelpers[i];
                        if ((helper.m_KeyStatusSNDelegate != null) && helper.m_KeyStatusSNDelegate.Equals(theDelegate))
                        {
                            this.m_aEventSinkHelpers.RemoveAt(i);
                            this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                            if (count <= 1)
                            {
                                Marshal.ReleaseComObject(this.m_ConnectionPoint);
                                this.m_ConnectionPoint = null;
                                this.m_aEventSinkHelpers = null;
                            }
                            break;
                        }
                    }
                }
            }
            finally
            {
                Monitor.Exit(this);
            }
        }

        /// <summary>
        /// It only casts and stores the container. An object lacking IConnectionPointContainer
        /// throws InvalidCastException here, and no lookup happens until the first add.
        /// </summary>
        public IRushAnswerEvents_EventProvider(object container)
        {
            this.m_ConnectionPointContainer = (IConnectionPointContainer) container;
        }

        /// <summary>
        /// This runs the Finalize cleanup at once, and SuppressFinalize then stops the garbage
        /// collector from running it a second time.
        /// </summary>
        public void Dispose()
        {
            this.Finalize();
            System.GC.SuppressFinalize(this);
        }
    }
}
