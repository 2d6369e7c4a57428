/*
 * Five sink helpers and four event providers bridge COM connection-point events to .NET delegates.
 * Each provider wraps an object cast to IConnectionPointContainer. The first handler added to any
 * of its events finds the connection point for a fixed interface ID. Every added handler gets its
 * own sink helper, which is advised to that point and stored with the cookie Advise returns. When
 * the source calls a sink method, the helper forwards only to the one delegate it holds and drops
 * the rest. Removing a handler unadvises the first helper holding an equal delegate. When the last
 * helper goes, the provider releases the connection point and clears its list, so the next add
 * starts over under the same lock on the provider instance.
 */
namespace TorteNix
{
	using System.Runtime.InteropServices;
	using System;

	/// <summary>
	/// ClassInterfaceType.None generates no class interface, so COM clients see this object only
	/// through the event interface it implements; FHidden keeps it out of type-library browsing.
	/// One instance is created and advised per handler added, and it carries just one non-null
	/// delegate.
	/// </summary>
	[ClassInterface(ClassInterfaceType.None)]
	[TypeLibType(TypeLibTypeFlags.FHidden)]
	public sealed class IDataCaptureEvents_SinkHelper : IDataCaptureEvents
	{
	
		/// <summary>
		/// Set by the ResetCaptureStatus add accessor and compared with Equals by its remove
		/// accessor; it stays null in helpers created for the other two events.
		/// </summary>
		public IDataCaptureEvents_ResetCaptureStatusEventHandler
			m_ResetCaptureStatusDelegate;

		public IDataCaptureEvents_DirectTransferEventHandler
			m_DirectTransferDelegate;

		public IDataCaptureEvents_TimeTransferEventHandler
			m_TimeTransferDelegate;

		/// <summary>
		/// Connection cookie returned by Advise, which the provider passes back to Unadvise when
		/// this helper's handler is removed. It is zero until Advise has returned.
		/// </summary>
		public int
			m_dwCookie;

		/// <summary>
		/// The event source calls this on every advised sink, so helpers made for DirectTransfer or
		/// TimeTransfer also receive it and drop it at the null check. Example: with one
		/// ResetCaptureStatus handler and one TimeTransfer handler added, a ResetCaptureStatus
		/// callback reaches both helpers, but only the first invokes a delegate.
		/// </summary>
		public void ResetCaptureStatus (int a, int b)
		{
			if (m_ResetCaptureStatusDelegate != null)
				m_ResetCaptureStatusDelegate.Invoke(a, b);
			return;
		}
	
		public void DirectTransfer (int a, int b, string c)
		{
			if (m_DirectTransferDelegate != null)
				m_DirectTransferDelegate.Invoke(a, b, c);
			return;
		}
	
		public void TimeTransfer (int a, int b, int c, string d)
		{
			if (m_TimeTransferDelegate != null)
				m_TimeTransferDelegate.Invoke(a, b, c, d);
			return;
		}
	
		/// <summary>
		/// Internal, so only this assembly creates helpers; every field starts cleared and is
		/// filled in by an add accessor after Advise succeeds.
		/// </summary>
		internal IDataCaptureEvents_SinkHelper ()
		{
			m_dwCookie = 0;
			m_ResetCaptureStatusDelegate = null;
			m_DirectTransferDelegate = null;
			m_TimeTransferDelegate = null;
		}
	}

	internal sealed partial class IDataCaptureEvents_EventProvider : IDataCaptureEvents_Event, IDisposable
	{
		/// <summary>
		/// Supplied once by the constructor and kept for the provider's lifetime; Init queries it
		/// each time the connection point has to be found again.
		/// </summary>
		private System.Runtime.InteropServices.ComTypes.IConnectionPointContainer
			m_ConnectionPointContainer;
		/// <summary>
		/// Holds one sink helper per added handler, in add order; it is null before the first add
		/// and again after the last remove.
		/// </summary>
		private System.Collections.ArrayList
			m_aEventSinkHelpers;
		/// <summary>
		/// Null means no connection is held, and add accessors take that as the signal to call
		/// Init.
		/// </summary>
		private System.Runtime.InteropServices.ComTypes.IConnectionPoint
			m_ConnectionPoint;

		/// <summary>
		/// Looks up the connection point and starts an empty helper list. An add accessor calls it
		/// under the lock whenever m_ConnectionPoint is null, both at first use and after the final
		/// remove released the point.
		/// </summary>
		private void Init()
		{
			System.Runtime.InteropServices.ComTypes.IConnectionPoint
				pCP = null;
			// The interface ID passed to FindConnectionPoint; the Guid(byte[]) constructor
			// requires exactly 16 bytes.
			Guid
				g = new Guid(
					new byte[]
					{ 151, 86, 242, 147,
					  106, 198, 30, 74,
					  149, 175, 108, 44,
					  136, 145, 248, 96 }
				);
			// FindConnectionPoint is declared without PreserveSig, so a failing HRESULT is thrown
			// as an exception before either field below is assigned.
			this.m_ConnectionPointContainer.FindConnectionPoint(ref g, out pCP);
			m_ConnectionPoint = pCP;
			m_aEventSinkHelpers = new System.Collections.ArrayList();
		}

		/// <summary>
		/// Each add makes a separate COM connection, so adding the same delegate twice produces two
		/// helpers, two cookies and two invocations per callback.
		/// </summary>
		public event IDataCaptureEvents_ResetCaptureStatusEventHandler ResetCaptureStatus
		{
			add
			{
				// Locks on the provider itself so that Init, Advise and list updates from
				// concurrent add and remove calls cannot interleave; the finally block releases
				// the lock even when Advise throws.
				System.Threading.Monitor.Enter(this);
				try
				{
					if (m_ConnectionPoint == null)
						Init();

					// A fresh helper per handler keeps a one-to-one link between a delegate and
					// its cookie, which is what lets remove unadvise exactly one connection.
					IDataCaptureEvents_SinkHelper
						aEventSinkHelper = new IDataCaptureEvents_SinkHelper();
					int
						dwCookie = 0;
					// Advise hands the helper to the event source; if it throws, the helper is
					// never stored and the list is unchanged.
					m_ConnectionPoint.Advise(aEventSinkHelper, out dwCookie);
					aEventSinkHelper.m_dwCookie = dwCookie;
					aEventSinkHelper.m_ResetCaptureStatusDelegate = value;
					// Stored only after Advise succeeded, so every helper in the list holds a
					// cookie Unadvise can use.
					m_aEventSinkHelpers.Add(aEventSinkHelper);
				}
				finally
				{
					System.Threading.Monitor.Exit(this);
				}
			}

			// Removes at most one subscription: the first helper, in add order, whose delegate
			// equals value. A value that was never added, or a remove after the list was cleared,
			// changes nothing.
			remove
			{
				System.Threading.Monitor.Enter(this);
				try
				{
					if (m_aEventSinkHelpers != null)
					{
						int
							len = m_aEventSinkHelpers.Count;
						// len is read once before the loop, which works because the loop breaks
						// right after RemoveAt and never indexes the shifted list again.
						for (int i = 0; i < len; i++)
						{
							IDataCaptureEvents_SinkHelper
								aEventSinkHelper = (IDataCaptureEvents_SinkHelper)
								m_aEventSinkHelpers[i];
							// The null check skips helpers that belong to the other events.
							// Delegate.Equals matches on target and method, so a delegate created
							// anew for the same method still finds its helper.
							if (aEventSinkHelper.m_ResetCaptureStatusDelegate != null
								&& aEventSinkHelper.m_ResetCaptureStatusDelegate.Equals(value))
							{
								// Taking the helper out of the list and unadvising its stored
								// cookie together end this one subscription; other helpers and
								// their connections stay in place.
								m_aEventSinkHelpers.RemoveAt(i);
								m_ConnectionPoint.Unadvise(aEventSinkHelper.m_dwCookie);
								// len is the count before RemoveAt, so 1 means the list is now
								// empty. Example: after two adds, the first remove sees len 2 and
								// keeps the connection point; the second sees len 1, releases it
								// and nulls both fields, so the next add calls Init again.
								if (len == 1)
								{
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
		}

		/// <summary>
		/// Follows the same pattern as ResetCaptureStatus but sets and matches
		/// m_DirectTransferDelegate, so these subscriptions share the provider's single connection
		/// point and helper list with the other two events.
		/// </summary>
		public event IDataCaptureEvents_DirectTransferEventHandler DirectTransfer
		{
			add
			{
				System.Threading.Monitor.Enter(this);
				try
				{
					if (m_ConnectionPoint == null)
						Init();

					IDataCaptureEvents_SinkHelper
						aEventSinkHelper = new IDataCaptureEvents_SinkHelper();
					int
						dwCookie = 0;
					m_ConnectionPoint.Advise(aEventSinkHelper, out dwCookie);
					aEventSinkHelper.m_dwCookie = dwCookie;
					aEventSinkHelper.m_DirectTransferDelegate = value;
					m_aEventSinkHelpers.Add(aEventSinkHelper);
				}
				finally
				{
					System.Threading.Monitor.Exit(this);
				}
			}

			remove
			{
				System.Threading.Monitor.Enter(this);
				try
				{
					if (m_aEventSinkHelpers != null)
					{
						int
							len = m_aEventSinkHelpers.Count;
						for (int i = 0; i < len; i++)
						{
							IDataCaptureEvents_SinkHelper
								aEventSinkHelper = (IDataCaptureEvents_SinkHelper)
								m_aEventSinkHelpers[i];
							if (aEventSinkHelper.m_DirectTransferDelegate != null
								&& aEventSinkHelper.m_DirectTransferDelegate.Equals(value))
							{
								m_aEventSinkHelpers.RemoveAt(i);
								m_ConnectionPoint.Unadvise(aEventSinkHelper.m_dwCookie);
								if (len == 1)
								{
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
		}

		/// <summary>
		/// Helpers for all three events sit in one list, so the len == 1 test in any remove
		/// accessor releases the connection point only when no handler of any of the three events
		/// is left.
		/// </summary>
		public event IDataCaptureEvents_TimeTransferEventHandler TimeTransfer
		{
			add
			{
				System.Threading.Monitor.Enter(this);
				try
				{
					if (m_ConnectionPoint == null)
						Init();

					IDataCaptureEvents_SinkHelper
						aEventSinkHelper = new IDataCaptureEvents_SinkHelper();
					int
						dwCookie = 0;
					m_ConnectionPoint.Advise(aEventSinkHelper, out dwCookie);
					aEventSinkHelper.m_dwCookie = dwCookie;
					aEventSinkHelper.m_TimeTransferDelegate = value;
					m_aEventSinkHelpers.Add(aEventSinkHelper);
				}
				finally
				{
					System.Threading.Monitor.Exit(this);
				}
			}

			remove
			{
				System.Threading.Monitor.Enter(this);
				try
				{
					if (m_aEventSinkHelpers != null)
					{
						int
							len = m_aEventSinkHelpers.Count;
						for (int i = 0; i < len; i++)
						{
							IDataCaptureEvents_SinkHelper
								aEventSinkHelper = (IDataCaptureEvents_SinkHelper)
								m_aEventSinkHelpers[i];
							if (aEventSinkHelper.m_TimeTransferDelegate != null
								&& aEventSinkHelper.m_TimeTransferDelegate.Equals(value))
							{
								m_aEventSinkHelpers.RemoveAt(i);
								m_ConnectionPoint.Unadvise(aEventSinkHelper.m_dwCookie);
								if (len == 1)
								{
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
		}


		/// <summary>
		/// The cast queries the object for IConnectionPointContainer and throws
		/// InvalidCastException if the object lacks it; nothing else happens until the first add,
		/// because Init is deferred.
		/// </summary>
		public IDataCaptureEvents_EventProvider(Object container)
		{
			m_ConnectionPointContainer =
				(System.Runtime.InteropServices.ComTypes.IConnectionPointContainer)container;
		}

		/// <summary>
		/// Calls Finalize directly and then tells the garbage collector not to call it again, so
		/// that work runs only once.
		/// </summary>
		public void Dispose()
		{
			Finalize();
			GC.SuppressFinalize(this);
		}
	}

	/// <summary>
	/// Sink for a second event interface with two callbacks; as with the other helpers, each
	/// instance forwards only the one delegate its add accessor assigned.
	/// </summary>
	[ClassInterface(ClassInterfaceType.None)]
	[TypeLibType(TypeLibTypeFlags.FHidden)]
	public sealed class IBusinessResearchEvents_SinkHelper : IBusinessResearchEvents
	{
	
		public IBusinessResearchEvents_KeyStatusEventHandler
			m_KeyStatusDelegate;

		public IBusinessResearchEvents_DataDownloadEventHandler
			m_DataDownloadDelegate;

		public int
			m_dwCookie;

		/// <summary>
		/// This KeyStatus passes a string, two ints and a string, while the IVoteEvents KeyStatus
		/// takes a different list, so the two handler types are not interchangeable.
		/// </summary>
		public void KeyStatus (string a, int b, int c, string d)
		{
			if (m_KeyStatusDelegate != null)
				m_KeyStatusDelegate.Invoke(a, b, c, d);
			return;
		}
	
		public void DataDownload (int a, int b, string c)
		{
			if (m_DataDownloadDelegate != null)
				m_DataDownloadDelegate.Invoke(a, b, c);
			return;
		}
	
		internal IBusinessResearchEvents_SinkHelper ()
		{
			m_dwCookie = 0;
			m_KeyStatusDelegate = null;
			m_DataDownloadDelegate = null;
		}
	}

	internal sealed partial class IBusinessResearchEvents_EventProvider : IBusinessResearchEvents_Event, IDisposable
	{
		/// <summary>
		/// Same three fields as the data-capture provider: the container from the constructor, the
		/// helper list, and the lazily found connection point.
		/// </summary>
		private System.Runtime.InteropServices.ComTypes.IConnectionPointContainer
			m_ConnectionPointContainer;
		private System.Collections.ArrayList
			m_aEventSinkHelpers;
		private System.Runtime.InteropServices.ComTypes.IConnectionPoint
			m_ConnectionPoint;

		private void Init()
		{
			System.Runtime.InteropServices.ComTypes.IConnectionPoint
				pCP = null;
			// A different 16-byte interface ID selects this provider's connection point; the rest
			// of Init matches the other providers.
			Guid
				g = new Guid(
					new byte[]
					{ 114, 103, 35, 75,
					  10, 238, 244, 71,
					  174, 7, 215, 181,
					  77, 134, 218, 233 }
				);
			this.m_ConnectionPointContainer.FindConnectionPoint(ref g, out pCP);
			m_ConnectionPoint = pCP;
			m_aEventSinkHelpers = new System.Collections.ArrayList();
		}

		public event IBusinessResearchEvents_KeyStatusEventHandler KeyStatus
		{
			add
			{
				System.Threading.Monitor.Enter(this);
				try
				{
					if (m_ConnectionPoint == null)
						Init();

					IBusinessResearchEvents_SinkHelper
						aEventSinkHelper = new IBusinessResearchEvents_SinkHelper();
					int
						dwCookie = 0;
					// The cookie from this Advise is unique to this helper and is the only handle
					// remove can use to end the connection.
					m_ConnectionPoint.Advise(aEventSinkHelper, out dwCookie);
					aEventSinkHelper.m_dwCookie = dwCookie;
					aEventSinkHelper.m_KeyStatusDelegate = value;
					m_aEventSinkHelpers.Add(aEventSinkHelper);
				}
				finally
				{
					System.Threading.Monitor.Exit(this);
				}
			}

			remove
			{
				System.Threading.Monitor.Enter(this);
				try
				{
					if (m_aEventSinkHelpers != null)
					{
						int
							len = m_aEventSinkHelpers.Count;
						for (int i = 0; i < len; i++)
						{
							IBusinessResearchEvents_SinkHelper
								aEventSinkHelper = (IBusinessResearchEvents_SinkHelper)
								m_aEventSinkHelpers[i];
							if (aEventSinkHelper.m_KeyStatusDelegate != null
								&& aEventSinkHelper.m_KeyStatusDelegate.Equals(value))
							{
								m_aEventSinkHelpers.RemoveAt(i);
								m_ConnectionPoint.Unadvise(aEventSinkHelper.m_dwCookie);
								// When this removes the last remaining helper of either KeyStatus
								// or DataDownload, ReleaseComObject releases the connection point
								// and the provider returns to its unconnected state.
								if (len == 1)
								{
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
		}

		/// <summary>
		/// Mirrors KeyStatus: a helper created here carries m_DataDownloadDelegate and leaves
		/// m_KeyStatusDelegate null, so KeyStatus callbacks that reach it are dropped.
		/// </summary>
		public event IBusinessResearchEvents_DataDownloadEventHandler DataDownload
		{
			add
			{
				System.Threading.Monitor.Enter(this);
				try
				{
					if (m_ConnectionPoint == null)
						Init();

					IBusinessResearchEvents_SinkHelper
						aEventSinkHelper = new IBusinessResearchEvents_SinkHelper();
					int
						dwCookie = 0;
					m_ConnectionPoint.Advise(aEventSinkHelper, out dwCookie);
					aEventSinkHelper.m_dwCookie = dwCookie;
					aEventSinkHelper.m_DataDownloadDelegate = value;
					m_aEventSinkHelpers.Add(aEventSinkHelper);
				}
				finally
				{
					System.Threading.Monitor.Exit(this);
				}
			}

			remove
			{
				System.Threading.Monitor.Enter(this);
				try
				{
					if (m_aEventSinkHelpers != null)
					{
						int
							len = m_aEventSinkHelpers.Count;
						for (int i = 0; i < len; i++)
						{
							IBusinessResearchEvents_SinkHelper
								aEventSinkHelper = (IBusinessResearchEvents_SinkHelper)
								m_aEventSinkHelpers[i];
							if (aEventSinkHelper.m_DataDownloadDelegate != null
								&& aEventSinkHelper.m_DataDownloadDelegate.Equals(value))
							{
								m_aEventSinkHelpers.RemoveAt(i);
								m_ConnectionPoint.Unadvise(aEventSinkHelper.m_dwCookie);
								if (len == 1)
								{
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
		}


		/// <summary>
		/// As in the other providers, the constructor only casts and stores the container, and no
		/// connection exists until a handler is added.
		/// </summary>
		public IBusinessResearchEvents_EventProvider(Object container)
		{
			m_ConnectionPointContainer =
				(System.Runtime.InteropServices.ComTypes.IConnectionPointContainer)container;
		}

		public void Dispose()
		{
			Finalize();
			GC.SuppressFinalize(this);
		}
	}

	/// <summary>
	/// Sink for a third event interface; KeyStatusSN is the only callback in this file with a
	/// double argument.
	/// </summary>
	[ClassInterface(ClassInterfaceType.None)]
	[TypeLibType(TypeLibTypeFlags.FHidden)]
	public sealed class IVoteEvents_SinkHelper : IVoteEvents
	{
	
		public IVoteEvents_KeyStatusEventHandler
			m_KeyStatusDelegate;

		public IVoteEvents_KeyStatusSNEventHandler
			m_KeyStatusSNDelegate;

		public int
			m_dwCookie;

		public void KeyStatus (string a, int b, string c)
		{
			if (m_KeyStatusDelegate != null)
				m_KeyStatusDelegate.Invoke(a, b, c);
			return;
		}
	
		/// <summary>
		/// Forwards all four arguments, the double included, unchanged to the KeyStatusSN delegate
		/// when one is set.
		/// </summary>
		public void KeyStatusSN (string a, string b, string c, double d)
		{
			if (m_KeyStatusSNDelegate != null)
				m_KeyStatusSNDelegate.Invoke(a, b, c, d);
			return;
		}
	
		internal IVoteEvents_SinkHelper ()
		{
			m_dwCookie = 0;
			m_KeyStatusDelegate = null;
			m_KeyStatusSNDelegate = null;
		}
	}

	internal sealed partial class IVoteEvents_EventProvider : IVoteEvents_Event, IDisposable
	{
		private System.Runtime.InteropServices.ComTypes.IConnectionPointContainer
			m_ConnectionPointContainer;
		private System.Collections.ArrayList
			m_aEventSinkHelpers;
		private System.Runtime.InteropServices.ComTypes.IConnectionPoint
			m_ConnectionPoint;

		private void Init()
		{
			System.Runtime.InteropServices.ComTypes.IConnectionPoint
				pCP = null;
			Guid
				g = new Guid(
					new byte[]
					{ 2, 41, 253, 224,
					  115, 123, 10, 74,
					  160, 216, 183, 120,
					  204, 146, 16, 146 }
				);
			this.m_ConnectionPointContainer.FindConnectionPoint(ref g, out pCP);
			m_ConnectionPoint = pCP;
			m_aEventSinkHelpers = new System.Collections.ArrayList();
		}

		/// <summary>
		/// Although it shares the name KeyStatus with the business-research provider, this event
		/// uses IVoteEvents_KeyStatusEventHandler and connects through this provider's own
		/// container.
		/// </summary>
		public event IVoteEvents_KeyStatusEventHandler KeyStatus
		{
			add
			{
				System.Threading.Monitor.Enter(this);
				try
				{
					if (m_ConnectionPoint == null)
						Init();

					IVoteEvents_SinkHelper
						aEventSinkHelper = new IVoteEvents_SinkHelper();
					int
						dwCookie = 0;
					m_ConnectionPoint.Advise(aEventSinkHelper, out dwCookie);
					aEventSinkHelper.m_dwCookie = dwCookie;
					aEventSinkHelper.m_KeyStatusDelegate = value;
					m_aEventSinkHelpers.Add(aEventSinkHelper);
				}
				finally
				{
					System.Threading.Monitor.Exit(this);
				}
			}

			remove
			{
				System.Threading.Monitor.Enter(this);
				try
				{
					if (m_aEventSinkHelpers != null)
					{
						int
							len = m_aEventSinkHelpers.Count;
						for (int i = 0; i < len; i++)
						{
							IVoteEvents_SinkHelper
								aEventSinkHelper = (IVoteEvents_SinkHelper)
								m_aEventSinkHelpers[i];
							if (aEventSinkHelper.m_KeyStatusDelegate != null
								&& aEventSinkHelper.m_KeyStatusDelegate.Equals(value))
							{
								m_aEventSinkHelpers.RemoveAt(i);
								m_ConnectionPoint.Unadvise(aEventSinkHelper.m_dwCookie);
								if (len == 1)
								{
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
		}

		public event IVoteEvents_KeyStatusSNEventHandler KeyStatusSN
		{
			add
			{
				System.Threading.Monitor.Enter(this);
				try
				{
					if (m_ConnectionPoint == null)
						Init();

					IVoteEvents_SinkHelper
						aEventSinkHelper = new IVoteEvents_SinkHelper();
					int
						dwCookie = 0;
					m_ConnectionPoint.Advise(aEventSinkHelper, out dwCookie);
					aEventSinkHelper.m_dwCookie = dwCookie;
					aEventSinkHelper.m_KeyStatusSNDelegate = value;
					m_aEventSinkHelpers.Add(aEventSinkHelper);
				}
				finally
				{
					System.Threading.Monitor.Exit(this);
				}
			}

			remove
			{
				System.Threading.Monitor.Enter(this);
				try
				{
					if (m_aEventSinkHelpers != null)
					{
						int
							len = m_aEventSinkHelpers.Count;
						for (int i = 0; i < len; i++)
						{
							IVoteEvents_SinkHelper
								aEventSinkHelper = (IVoteEvents_SinkHelper)
								m_aEventSinkHelpers[i];
							// Only a helper created by the KeyStatusSN add accessor has a non-null
							// m_KeyStatusSNDelegate, so KeyStatus helpers are never matched here.
							if (aEventSinkHelper.m_KeyStatusSNDelegate != null
								&& aEventSinkHelper.m_KeyStatusSNDelegate.Equals(value))
							{
								m_aEventSinkHelpers.RemoveAt(i);
								m_ConnectionPoint.Unadvise(aEventSinkHelper.m_dwCookie);
								if (len == 1)
								{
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
		}


		/// <summary>
		/// Stores the cast container only; the connection point is found on the first add to
		/// KeyStatus or KeyStatusSN.
		/// </summary>
		public IVoteEvents_EventProvider(Object container)
		{
			m_ConnectionPointContainer =
				(System.Runtime.InteropServices.ComTypes.IConnectionPointContainer)container;
		}

		public void Dispose()
		{
			Finalize();
			GC.SuppressFinalize(this);
		}
	}

	/// <summary>
	/// Sink for a fourth interface with three callbacks, two of which receive a single object
	/// argument.
	/// </summary>
	[ClassInterface(ClassInterfaceType.None)]
	[TypeLibType(TypeLibTypeFlags.FHidden)]
	public sealed class IBaseConnectionEvents_SinkHelper : IBaseConnectionEvents
	{
	
		public IBaseConnectionEvents_BaseOnLineEventHandler
			m_BaseOnLineDelegate;

		public IBaseConnectionEvents_OutputDataEventHandler
			m_OutputDataDelegate;

		public IBaseConnectionEvents_InputDataEventHandler
			m_InputDataDelegate;

		public int
			m_dwCookie;

		public void BaseOnLine (int a, int b)
		{
			if (m_BaseOnLineDelegate != null)
				m_BaseOnLineDelegate.Invoke(a, b);
			return;
		}
	
		/// <summary>
		/// The object argument is passed through as received; no conversion or copy is made here.
		/// </summary>
		public void OutputData (object a)
		{
			if (m_OutputDataDelegate != null)
				m_OutputDataDelegate.Invoke(a);
			return;
		}
	
		public void InputData (object a)
		{
			if (m_InputDataDelegate != null)
				m_InputDataDelegate.Invoke(a);
			return;
		}
	
		internal IBaseConnectionEvents_SinkHelper ()
		{
			m_dwCookie = 0;
			m_BaseOnLineDelegate = null;
			m_OutputDataDelegate = null;
			m_InputDataDelegate = null;
		}
	}

	internal sealed partial class IBaseConnectionEvents_EventProvider : IBaseConnectionEvents_Event, IDisposable
	{
		private System.Runtime.InteropServices.ComTypes.IConnectionPointContainer
			m_ConnectionPointContainer;
		private System.Collections.ArrayList
			m_aEventSinkHelpers;
		private System.Runtime.InteropServices.ComTypes.IConnectionPoint
			m_ConnectionPoint;

		/// <summary>
		/// Init for this provider uses its own interface ID but otherwise behaves as in the
		/// providers above.
		/// </summary>
		private void Init()
		{
			System.Runtime.InteropServices.ComTypes.IConnectionPoint
				pCP = null;
			Guid
				g = new Guid(
					new byte[]
					{ 164, 6, 212, 51,
					  41, 87, 64, 75,
					  162, 60, 82, 254,
					  193, 35, 114, 112 }
				);
			this.m_ConnectionPointContainer.FindConnectionPoint(ref g, out pCP);
			m_ConnectionPoint = pCP;
			m_aEventSinkHelpers = new System.Collections.ArrayList();
		}

		public event IBaseConnectionEvents_BaseOnLineEventHandler BaseOnLine
		{
			add
			{
				System.Threading.Monitor.Enter(this);
				try
				{
					if (m_ConnectionPoint == null)
						Init();

					IBaseConnectionEvents_SinkHelper
						aEventSinkHelper = new IBaseConnectionEvents_SinkHelper();
					int
						dwCookie = 0;
					m_ConnectionPoint.Advise(aEventSinkHelper, out dwCookie);
					aEventSinkHelper.m_dwCookie = dwCookie;
					aEventSinkHelper.m_BaseOnLineDelegate = value;
					m_aEventSinkHelpers.Add(aEventSinkHelper);
				}
				finally
				{
					System.Threading.Monitor.Exit(this);
				}
			}

			remove
			{
				System.Threading.Monitor.Enter(this);
				try
				{
					if (m_aEventSinkHelpers != null)
					{
						int
							len = m_aEventSinkHelpers.Count;
						for (int i = 0; i < len; i++)
						{
							IBaseConnectionEvents_SinkHelper
								aEventSinkHelper = (IBaseConnectionEvents_SinkHelper)
								m_aEventSinkHelpers[i];
							if (aEventSinkHelper.m_BaseOnLineDelegate != null
								&& aEventSinkHelper.m_BaseOnLineDelegate.Equals(value))
							{
								m_aEventSinkHelpers.RemoveAt(i);
								// The cookie stored at add time identifies exactly this
								// connection, so other BaseOnLine, OutputData or InputData
								// subscriptions keep receiving callbacks.
								m_ConnectionPoint.Unadvise(aEventSinkHelper.m_dwCookie);
								if (len == 1)
								{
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
		}

		public event IBaseConnectionEvents_OutputDataEventHandler OutputData
		{
			add
			{
				System.Threading.Monitor.Enter(this);
				try
				{
					if (m_ConnectionPoint == null)
						Init();

					IBaseConnectionEvents_SinkHelper
						aEventSinkHelper = new IBaseConnectionEvents_SinkHelper();
					int
						dwCookie = 0;
					m_ConnectionPoint.Advise(aEventSinkHelper, out dwCookie);
					aEventSinkHelper.m_dwCookie = dwCookie;
					aEventSinkHelper.m_OutputDataDelegate = value;
					m_aEventSinkHelpers.Add(aEventSinkHelper);
				}
				finally
				{
					System.Threading.Monitor.Exit(this);
				}
			}

			remove
			{
				System.Threading.Monitor.Enter(this);
				try
				{
					if (m_aEventSinkHelpers != null)
					{
						int
							len = m_aEventSinkHelpers.Count;
						for (int i = 0; i < len; i++)
						{
							IBaseConnectionEvents_SinkHelper
								aEventSinkHelper = (IBaseConnectionEvents_SinkHelper)
								m_aEventSinkHelpers[i];
							if (aEventSinkHelper.m_OutputDataDelegate != null
								&& aEventSinkHelper.m_OutputDataDelegate.Equals(value))
							{
								m_aEventSinkHelpers.RemoveAt(i);
								m_ConnectionPoint.Unadvise(aEventSinkHelper.m_dwCookie);
								if (len == 1)
								{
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
		}

		/// <summary>
		/// Last of three events sharing this provider's connection point; adds and removes across
		/// the three can come in any order, because each helper is matched by its own delegate.
		/// </summary>
		public event IBaseConnectionEvents_InputDataEventHandler InputData
		{
			add
			{
				System.Threading.Monitor.Enter(this);
				try
				{
					if (m_ConnectionPoint == null)
						Init();

					IBaseConnectionEvents_SinkHelper
						aEventSinkHelper = new IBaseConnectionEvents_SinkHelper();
					int
						dwCookie = 0;
					m_ConnectionPoint.Advise(aEventSinkHelper, out dwCookie);
					aEventSinkHelper.m_dwCookie = dwCookie;
					aEventSinkHelper.m_InputDataDelegate = value;
					m_aEventSinkHelpers.Add(aEventSinkHelper);
				}
				finally
				{
					System.Threading.Monitor.Exit(this);
				}
			}

			remove
			{
				System.Threading.Monitor.Enter(this);
				try
				{
					if (m_aEventSinkHelpers != null)
					{
						int
							len = m_aEventSinkHelpers.Count;
						for (int i = 0; i < len; i++)
						{
							IBaseConnectionEvents_SinkHelper
								aEventSinkHelper = (IBaseConnectionEvents_SinkHelper)
								m_aEventSinkHelpers[i];
							if (aEventSinkHelper.m_InputDataDelegate != null
								&& aEventSinkHelper.m_InputDataDelegate.Equals(value))
							{
								m_aEventSinkHelpers.RemoveAt(i);
								m_ConnectionPoint.Unadvise(aEventSinkHelper.m_dwCookie);
								if (len == 1)
								{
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
		}


		/// <summary>
		/// Casts and stores the container; a failed cast throws here rather than at the first add.
		/// </summary>
		public IBaseConnectionEvents_EventProvider(Object container)
		{
			m_ConnectionPointContainer =
				(System.Runtime.InteropServices.ComTypes.IConnectionPointContainer)container;
		}

		public void Dispose()
		{
			Finalize();
			GC.SuppressFinalize(this);
		}
	}

	/// <summary>
	/// Sink for a fifth interface with a single callback; its DataDownload has the same argument
	/// list as the business-research one but a distinct handler type.
	/// </summary>
	[ClassInterface(ClassInterfaceType.None)]
	[TypeLibType(TypeLibTypeFlags.FHidden)]
	public sealed class IWordStockEvents_SinkHelper : IWordStockEvents
	{
	
		public IWordStockEvents_DataDownloadEventHandler
			m_DataDownloadDelegate;

		/// <summary>
		/// Zero until a provider stores the cookie Advise returned.
		/// </summary>
		public int
			m_dwCookie;

		/// <summary>
		/// With only one delegate field, any advised instance that has it set forwards every
		/// DataDownload callback it receives.
		/// </summary>
		public void DataDownload (int a, int b, string c)
		{
			if (m_DataDownloadDelegate != null)
				m_DataDownloadDelegate.Invoke(a, b, c);
			return;
		}
	
		internal IWordStockEvents_SinkHelper ()
		{
			m_dwCookie = 0;
			m_DataDownloadDelegate = null;
		}
	}
}
