/*
 * Connects .NET delegates to COM connection-point events for six event interfaces. Each
 * EventProvider wraps a COM object that implements IConnectionPointContainer and, on the first
 * handler added, looks up the connection point for its interface. Every add wraps the delegate in
 * a new SinkHelper, advises it, and keeps it in a list. The remove methods unadvise it again. The
 * SinkHelper classes are the COM-visible sinks: the source calls their interface methods and they
 * forward each call to the one delegate set on them. When the last sink in a provider is removed,
 * the connection point is released and the next add starts over from the lookup.
 */
using System;
using System.Diagnostics.CodeAnalysis;
using System.Runtime.InteropServices;
using System.Runtime.InteropServices.ComTypes;
using System.Runtime.CompilerServices;
using System.Security.Permissions;
using System.Collections;

namespace TorteNix
{
	#region helper class 

	internal sealed partial class IWordStockEvents_EventProvider :
			IWordStockEvents_Event, IDisposable
	{
		#region dynamic Sink management 

		/// <summary>
		/// Each handler gets its own sink and its own Advise connection, so adding the same
		/// delegate twice makes two connections and the event reaches it twice. All add and remove
		/// methods lock on the provider, so they serialize against each other.
		/// </summary>
		public void add_DataDownload(IWordStockEvents_DataDownloadEventHandler eventHandler)
		{
			lock (this)
			{
				// The connection point and sink list are created lazily here, and recreated after
				// the last handler was removed, because removal resets the connection point to
				// null.
				if (m_ConnectionPoint == null) { Init(); }
				IWordStockEvents_SinkHelper sinkObject = new IWordStockEvents_SinkHelper();
				int cookie = 0;
				// Advise registers the sink with the COM source and returns a cookie naming this
				// connection. If it throws, the sink is neither stored nor added, and any Init
				// done just before stays in place.
				m_ConnectionPoint.Advise(sinkObject, out cookie);
				// The cookie must be kept on the sink, because Unadvise in the remove method needs
				// it to drop exactly this connection.
				sinkObject.m_dwCookie = cookie;
				sinkObject.m_DataDownloadDelegate = eventHandler;
				// The list holds the sinks so they stay reachable while advised, and so remove can
				// find them by delegate.
				m_aEventSinkHelpers.Add(sinkObject);
			}
		}
		/// <summary>
		/// Drops only the first sink whose delegate equals the handler. A handler added twice needs
		/// two removals, and a handler that was never added leaves everything unchanged.
		/// </summary>
		public void remove_DataDownload(IWordStockEvents_DataDownloadEventHandler eventHandler)
		{
			lock (this)
			{
				// The list is null before any add, and again after the last sink was removed, so
				// there is nothing to search.
				if (m_aEventSinkHelpers == null) { return; }
				// The count is read once before the loop. This is fine only because the loop
				// breaks right after the single RemoveAt.
				int count = m_aEventSinkHelpers.Count;
				int index = 0;
				if (0 < count)
				{
					do
					{
						IWordStockEvents_SinkHelper oSink = ((IWordStockEvents_SinkHelper)(m_aEventSinkHelpers[index]));
						// Sinks made for another event of the same provider have this field null
						// and are skipped.
						if (oSink.m_DataDownloadDelegate != null)
						{
							// Delegate equality compares target and method, so a new delegate
							// built over the same instance method still matches.
							if (oSink.m_DataDownloadDelegate.Equals(eventHandler))
							{
								// The sink leaves the list before Unadvise. If Unadvise throws,
								// the sink is already gone from the list while still counted
								// against the old total.
								m_aEventSinkHelpers.RemoveAt(index);
								m_ConnectionPoint.Unadvise(oSink.m_dwCookie);
								// Count is the size before the removal, so 1 means the list is now
								// empty. Example: with sinks [A, B, C], removing B gives count 3,
								// index 1 matches, the list becomes [A, C], and the connection
								// point is kept. With only [A], count is 1, so the point is
								// released and both fields are nulled.
								if (count <= 1)
								{
									Marshal.ReleaseComObject(m_ConnectionPoint);
									m_ConnectionPoint = null;
									m_aEventSinkHelpers = null;
								}
								// Leaving here keeps the stale count and index from being used on
								// the shortened list.
								break;
							}
						}
						index++;
					}
					while (index < count);
				}
			}
		}

		#endregion

		#region helper methods 

		/// <summary>
		/// Must run before Advise, because Advise needs m_ConnectionPoint, and it must also create
		/// the list that add writes into.
		/// </summary>
		private void Init()
		{
			IConnectionPoint tmpConnectionPoint = null;
			// This is the interface ID of the outgoing event interface this provider attaches to.
			// It must match the interface that IWordStockEvents_SinkHelper implements.
			Guid tmpIID = new Guid(0x0264C334u, 0xF3AD, 0x4C02, 0xB9, 9, 0x4A, 0x10, 0xE2, 0x76, 0x75, 15);
			// The COM call reports failure as an exception through interop. In that case
			// m_ConnectionPoint stays null and the list is not created.
			this.m_ConnectionPointContainer.FindConnectionPoint(ref tmpIID, out tmpConnectionPoint);
			m_ConnectionPoint = tmpConnectionPoint;
			m_aEventSinkHelpers = new System.Collections.ArrayList();
		}

		/// <summary>
		/// Runs Finalize directly, then tells the garbage collector not to call the finalizer again
		/// for this object.
		/// </summary>
		public void Dispose()
		{
			Finalize();
			GC.SuppressFinalize(this);
		}

		#endregion

		#region Constructor 

		/// <summary>
		/// The cast queries the COM object for IConnectionPointContainer and throws
		/// InvalidCastException if it lacks that interface. No connection is made until the first
		/// add.
		/// </summary>
		public IWordStockEvents_EventProvider(object container)
		{
			this.m_ConnectionPointContainer = (IConnectionPointContainer)container;
		}

		#endregion

		#region Member variables 

		/// <summary>
		/// The event source given to the constructor. It is kept for the whole life of the provider
		/// so Init can run again after a full removal.
		/// </summary>
		IConnectionPointContainer m_ConnectionPointContainer;
		/// <summary>
		/// Holds the advised sinks of every event of this provider together. Null means no
		/// connection point is held.
		/// </summary>
		System.Collections.ArrayList m_aEventSinkHelpers;
		/// <summary>
		/// Null until the first add, and again after the last remove.
		/// </summary>
		IConnectionPoint m_ConnectionPoint;

		#endregion
	}

	/// <summary>
	/// ClassInterface None exposes only the event interface to COM. FHidden keeps this class out of
	/// type library browsing.
	/// </summary>
	[ClassInterface(ClassInterfaceType.None), TypeLibType(TypeLibTypeFlags.FHidden)]
	public sealed class IClozeEvents_SinkHelper : IClozeEvents
	{
		/// <summary>
		/// Set by the provider's add method. A null value makes KeyStatus a silent no-op.
		/// </summary>
		public IClozeEvents_KeyStatusEventHandler m_KeyStatusDelegate;
		/// <summary>
		/// The Advise cookie. It stays 0 until the provider stores the real one right after
		/// advising.
		/// </summary>
		public int m_dwCookie;

		/// <summary>
		/// Called by the COM source. The call runs the delegate on the caller's thread, and any
		/// exception from the handler goes back to that caller.
		/// </summary>
		public void KeyStatus(string percent, int Signals, string Message, double Face)
		{
			if (m_KeyStatusDelegate != null)
			{
				m_KeyStatusDelegate(percent, Signals, Message, Face);
				return;
			}
		}
		/// <summary>
		/// The constructor is internal, so only the providers in this assembly create sinks.
		/// </summary>
		internal IClozeEvents_SinkHelper()
		{
			m_dwCookie = 0;
			m_KeyStatusDelegate = null;
		}
	}
	/// <summary>
	/// Has two delegate fields, but each instance gets only one of them set by the provider. A sink
	/// created for KeyStatus therefore ignores DataDownload calls, and the reverse is also true.
	/// </summary>
	[ClassInterface(ClassInterfaceType.None), TypeLibType(TypeLibTypeFlags.FHidden)]
	public sealed class IBatchEvaluationEvents_SinkHelper : IBatchEvaluationEvents
	{
		public IBatchEvaluationEvents_KeyStatusEventHandler m_KeyStatusDelegate;
		public IBatchEvaluationEvents_DataDownloadEventHandler m_DataDownloadDelegate;
		public int m_dwCookie;

		/// <summary>
		/// The parameter types follow this event interface's KeyStatus signature, which differs
		/// from the Cloze and Election versions, so the handler types are not interchangeable.
		/// </summary>
		public void KeyStatus(string percent, int Signals, int Message, string Face)
		{
			if (m_KeyStatusDelegate != null)
			{
				m_KeyStatusDelegate(percent, Signals, Message, Face);
				return;
			}
		}
		public void DataDownload(int lastProgressValue, int MaxProgressValue, string Name)
		{
			if (m_DataDownloadDelegate != null)
			{
				m_DataDownloadDelegate(lastProgressValue, MaxProgressValue, Name);
				return;
			}
		}
		internal IBatchEvaluationEvents_SinkHelper()
		{
			m_dwCookie = 0;
			m_KeyStatusDelegate = null;
			m_DataDownloadDelegate = null;
		}
	}
	/// <summary>
	/// Single-event sink. DataDownload calls arrive only if m_DataDownloadDelegate was set by
	/// add_DataDownload.
	/// </summary>
	[ClassInterface(ClassInterfaceType.None), TypeLibType(TypeLibTypeFlags.FHidden)]
	public sealed class IAvoidItemsDownloadEvents_SinkHelper : IAvoidItemsDownloadEvents
	{
		public IAvoidItemsDownloadEvents_DataDownloadEventHandler m_DataDownloadDelegate;
		public int m_dwCookie;

		public void DataDownload(int lastProgressValue, int MaxProgressValue, string Name)
		{
			if (m_DataDownloadDelegate != null)
			{
				m_DataDownloadDelegate(lastProgressValue, MaxProgressValue, Name);
				return;
			}
		}
		internal IAvoidItemsDownloadEvents_SinkHelper()
		{
			m_dwCookie = 0;
			m_DataDownloadDelegate = null;
		}
	}
	/// <summary>
	/// Forwards the two Enabled arguments unchanged to the delegate set by add_Enabled.
	/// </summary>
	[ClassInterface(ClassInterfaceType.None), TypeLibType(TypeLibTypeFlags.FHidden)]
	public sealed class IMobileBaseManageEvents_SinkHelper : IMobileBaseManageEvents
	{
		public IMobileBaseManageEvents_EnabledEventHandler m_EnabledDelegate;
		public int m_dwCookie;

		public void Enabled(int pArray, bool Status)
		{
			if (m_EnabledDelegate != null)
			{
				m_EnabledDelegate(pArray, Status);
				return;
			}
		}
		internal IMobileBaseManageEvents_SinkHelper()
		{
			m_dwCookie = 0;
			m_EnabledDelegate = null;
		}
	}
	/// <summary>
	/// Carries four delegate slots, but each instance serves one event. The provider makes a
	/// separate sink and connection for every handler of every event type.
	/// </summary>
	[ClassInterface(ClassInterfaceType.None), TypeLibType(TypeLibTypeFlags.FHidden)]
	public sealed class IElectionEvents_SinkHelper : IElectionEvents
	{
		public IElectionEvents_KeyStatusEventHandler m_KeyStatusDelegate;
		public IElectionEvents_DataDownloadEventHandler m_DataDownloadDelegate;
		public IElectionEvents_ElectorEventHandler m_ElectorDelegate;
		public IElectionEvents_ReferrerEventHandler m_ReferrerDelegate;
		public int m_dwCookie;

		public void KeyStatus(string percent, int SignalStrength, int Beep, string nowPage)
		{
			if (m_KeyStatusDelegate != null)
			{
				m_KeyStatusDelegate(percent, SignalStrength, Beep, nowPage);
				return;
			}
		}
		public void DataDownload(int lastProgressValue, int MaxProgressValue, string Name)
		{
			if (m_DataDownloadDelegate != null)
			{
				m_DataDownloadDelegate(lastProgressValue, MaxProgressValue, Name);
				return;
			}
		}
		public void Elector(string nowPage, int totalPage, int nowItem, string itemName)
		{
			if (m_ElectorDelegate != null)
			{
				m_ElectorDelegate(nowPage, totalPage, nowItem, itemName);
				return;
			}
		}
		public void Referrer(string nowPage, int nowItem, int ElectorType, int referrorPage, string itemName, string bunName)
		{
			if (m_ReferrerDelegate != null)
			{
				m_ReferrerDelegate(nowPage, nowItem, ElectorType, referrorPage, itemName, bunName);
				return;
			}
		}
		internal IElectionEvents_SinkHelper()
		{
			m_dwCookie = 0;
			m_KeyStatusDelegate = null;
			m_DataDownloadDelegate = null;
			m_ElectorDelegate = null;
			m_ReferrerDelegate = null;
		}
	}

	#endregion

	#region Event 

	internal sealed partial class IClozeEvents_EventProvider :
			IClozeEvents_Event, IDisposable
	{
		#region dynamic Sink management 

		
		/// <summary>
		/// Follows the same pattern as the WordStock add: it initializes lazily, advises a new
		/// sink, stores the cookie, and keeps the sink in the list.
		/// </summary>
		public void add_KeyStatus(IClozeEvents_KeyStatusEventHandler eventHandler)
		{
			lock (this)
			{
				if (m_ConnectionPoint == null) { Init(); }
				IClozeEvents_SinkHelper sinkObject = new IClozeEvents_SinkHelper();
				int cookie = 0;
				m_ConnectionPoint.Advise(sinkObject, out cookie);
				sinkObject.m_dwCookie = cookie;
				sinkObject.m_KeyStatusDelegate = eventHandler;
				m_aEventSinkHelpers.Add(sinkObject);
			}
		}
		
		/// <summary>
		/// Finds the first sink whose KeyStatus delegate equals the handler, unadvises it, and
		/// releases the connection point once no sinks remain.
		/// </summary>
		public void remove_KeyStatus(IClozeEvents_KeyStatusEventHandler eventHandler)
		{
			lock (this)
			{
				if (m_aEventSinkHelpers == null) { return; }
				int count = m_aEventSinkHelpers.Count;
				int index = 0;
				if (0 < count)
				{
					do
					{
						IClozeEvents_SinkHelper oSink = ((IClozeEvents_SinkHelper)(m_aEventSinkHelpers[index]));
						if (oSink.m_KeyStatusDelegate != null)
						{
							if (oSink.m_KeyStatusDelegate.Equals(eventHandler))
							{
								m_aEventSinkHelpers.RemoveAt(index);
								m_ConnectionPoint.Unadvise(oSink.m_dwCookie);
								if (count <= 1)
								{
									Marshal.ReleaseComObject(m_ConnectionPoint);
									m_ConnectionPoint = null;
									m_aEventSinkHelpers = null;
								}
								break;
							}
						}
						index++;
					}
					while (index < count);
				}
			}
		}

		#endregion

		#region helper methods 

		/// <summary>
		/// Run from add whenever m_ConnectionPoint is null.
		/// </summary>
		private void Init()
		{
			IConnectionPoint tmpConnectionPoint = null;
			// The ID of the event interface for IClozeEvents_SinkHelper. Advise on a connection
			// point of another interface would not match this sink.
			Guid tmpIID = new Guid(0x01E8A536u, 0xB162, 0x414F, 0xAE, 15, 0xDE, 0x1A, 130, 0x69, 0x24, 7);
			this.m_ConnectionPointContainer.FindConnectionPoint(ref tmpIID, out tmpConnectionPoint);
			m_ConnectionPoint = tmpConnectionPoint;
			m_aEventSinkHelpers = new System.Collections.ArrayList();
		}

		/// <summary>
		/// Runs Finalize and then suppresses the finalizer so cleanup is not run a second time by
		/// the garbage collector.
		/// </summary>
		public void Dispose()
		{
			Finalize();
			GC.SuppressFinalize(this);
		}

		#endregion

		#region Constructor 

		/// <summary>
		/// Fails at once with InvalidCastException if the container is not a connection-point
		/// container.
		/// </summary>
		public IClozeEvents_EventProvider(object container)
		{
			this.m_ConnectionPointContainer = (IConnectionPointContainer)container;
		}

		#endregion

		#region Member variables 

		IConnectionPointContainer m_ConnectionPointContainer;
		System.Collections.ArrayList m_aEventSinkHelpers;
		IConnectionPoint m_ConnectionPoint;

		#endregion
	}
	internal sealed partial class IBatchEvaluationEvents_EventProvider :
			IBatchEvaluationEvents_Event, IDisposable
	{
		#region dynamic Sink management 

		
		/// <summary>
		/// KeyStatus and DataDownload handlers share one connection point and one sink list, but
		/// each handler gets its own sink.
		/// </summary>
		public void add_KeyStatus(IBatchEvaluationEvents_KeyStatusEventHandler eventHandler)
		{
			lock (this)
			{
				if (m_ConnectionPoint == null) { Init(); }
				IBatchEvaluationEvents_SinkHelper sinkObject = new IBatchEvaluationEvents_SinkHelper();
				int cookie = 0;
				m_ConnectionPoint.Advise(sinkObject, out cookie);
				sinkObject.m_dwCookie = cookie;
				sinkObject.m_KeyStatusDelegate = eventHandler;
				m_aEventSinkHelpers.Add(sinkObject);
			}
		}
		
		/// <summary>
		/// The count check covers sinks of both events together. The point is released only when
		/// removing this handler empties the list of both kinds.
		/// </summary>
		public void remove_KeyStatus(IBatchEvaluationEvents_KeyStatusEventHandler eventHandler)
		{
			lock (this)
			{
				if (m_aEventSinkHelpers == null) { return; }
				int count = m_aEventSinkHelpers.Count;
				int index = 0;
				if (0 < count)
				{
					do
					{
						IBatchEvaluationEvents_SinkHelper oSink = ((IBatchEvaluationEvents_SinkHelper)(m_aEventSinkHelpers[index]));
						if (oSink.m_KeyStatusDelegate != null)
						{
							if (oSink.m_KeyStatusDelegate.Equals(eventHandler))
							{
								m_aEventSinkHelpers.RemoveAt(index);
								m_ConnectionPoint.Unadvise(oSink.m_dwCookie);
								if (count <= 1)
								{
									Marshal.ReleaseComObject(m_ConnectionPoint);
									m_ConnectionPoint = null;
									m_aEventSinkHelpers = null;
								}
								break;
							}
						}
						index++;
					}
					while (index < count);
				}
			}
		}
		
		/// <summary>
		/// A handler added here gets a sink whose KeyStatus delegate is null, so that sink ignores
		/// KeyStatus calls from the source.
		/// </summary>
		public void add_DataDownload(IBatchEvaluationEvents_DataDownloadEventHandler eventHandler)
		{
			lock (this)
			{
				if (m_ConnectionPoint == null) { Init(); }
				IBatchEvaluationEvents_SinkHelper sinkObject = new IBatchEvaluationEvents_SinkHelper();
				int cookie = 0;
				m_ConnectionPoint.Advise(sinkObject, out cookie);
				sinkObject.m_dwCookie = cookie;
				sinkObject.m_DataDownloadDelegate = eventHandler;
				m_aEventSinkHelpers.Add(sinkObject);
			}
		}
		
		/// <summary>
		/// Checks only the DataDownload delegates, so a KeyStatus handler with an equal delegate is
		/// never removed by this method.
		/// </summary>
		public void remove_DataDownload(IBatchEvaluationEvents_DataDownloadEventHandler eventHandler)
		{
			lock (this)
			{
				if (m_aEventSinkHelpers == null) { return; }
				int count = m_aEventSinkHelpers.Count;
				int index = 0;
				if (0 < count)
				{
					do
					{
						IBatchEvaluationEvents_SinkHelper oSink = ((IBatchEvaluationEvents_SinkHelper)(m_aEventSinkHelpers[index]));
						if (oSink.m_DataDownloadDelegate != null)
						{
							if (oSink.m_DataDownloadDelegate.Equals(eventHandler))
							{
								m_aEventSinkHelpers.RemoveAt(index);
								m_ConnectionPoint.Unadvise(oSink.m_dwCookie);
								if (count <= 1)
								{
									Marshal.ReleaseComObject(m_ConnectionPoint);
									m_ConnectionPoint = null;
									m_aEventSinkHelpers = null;
								}
								break;
							}
						}
						index++;
					}
					while (index < count);
				}
			}
		}

		#endregion

		#region helper methods 

		/// <summary>
		/// Creates the list anew, so sinks from before a full release are not carried over.
		/// </summary>
		private void Init()
		{
			IConnectionPoint tmpConnectionPoint = null;
			// The ID of the event interface implemented by IBatchEvaluationEvents_SinkHelper.
			Guid tmpIID = new Guid(0x7456D74Eu, 0xDD77, 0x4FAE, 170, 0xEF, 0x70, 0x5B, 0x6C, 0x71, 248, 248);
			this.m_ConnectionPointContainer.FindConnectionPoint(ref tmpIID, out tmpConnectionPoint);
			m_ConnectionPoint = tmpConnectionPoint;
			m_aEventSinkHelpers = new System.Collections.ArrayList();
		}

		/// <summary>
		/// The same disposal order as in the other providers: Finalize first, then
		/// SuppressFinalize.
		/// </summary>
		public void Dispose()
		{
			Finalize();
			GC.SuppressFinalize(this);
		}

		#endregion

		#region Constructor 

		/// <summary>
		/// The container is stored as given. Later adds query it each time Init runs.
		/// </summary>
		public IBatchEvaluationEvents_EventProvider(object container)
		{
			this.m_ConnectionPointContainer = (IConnectionPointContainer)container;
		}

		#endregion

		#region Member variables 

		IConnectionPointContainer m_ConnectionPointContainer;
		System.Collections.ArrayList m_aEventSinkHelpers;
		IConnectionPoint m_ConnectionPoint;

		#endregion
	}
	internal sealed partial class IAvoidItemsDownloadEvents_EventProvider :
			IAvoidItemsDownloadEvents_Event, IDisposable
	{
		#region dynamic Sink management 

		
		/// <summary>
		/// Advises one new IAvoidItemsDownloadEvents_SinkHelper per handler under the provider
		/// lock.
		/// </summary>
		public void add_DataDownload(IAvoidItemsDownloadEvents_DataDownloadEventHandler eventHandler)
		{
			lock (this)
			{
				if (m_ConnectionPoint == null) { Init(); }
				IAvoidItemsDownloadEvents_SinkHelper sinkObject = new IAvoidItemsDownloadEvents_SinkHelper();
				int cookie = 0;
				m_ConnectionPoint.Advise(sinkObject, out cookie);
				sinkObject.m_dwCookie = cookie;
				sinkObject.m_DataDownloadDelegate = eventHandler;
				m_aEventSinkHelpers.Add(sinkObject);
			}
		}
		
		/// <summary>
		/// Returns without change if nothing was ever added or everything was already removed.
		/// </summary>
		public void remove_DataDownload(IAvoidItemsDownloadEvents_DataDownloadEventHandler eventHandler)
		{
			lock (this)
			{
				if (m_aEventSinkHelpers == null) { return; }
				int count = m_aEventSinkHelpers.Count;
				int index = 0;
				if (0 < count)
				{
					do
					{
						IAvoidItemsDownloadEvents_SinkHelper oSink = ((IAvoidItemsDownloadEvents_SinkHelper)(m_aEventSinkHelpers[index]));
						if (oSink.m_DataDownloadDelegate != null)
						{
							if (oSink.m_DataDownloadDelegate.Equals(eventHandler))
							{
								m_aEventSinkHelpers.RemoveAt(index);
								m_ConnectionPoint.Unadvise(oSink.m_dwCookie);
								if (count <= 1)
								{
									Marshal.ReleaseComObject(m_ConnectionPoint);
									m_ConnectionPoint = null;
									m_aEventSinkHelpers = null;
								}
								break;
							}
						}
						index++;
					}
					while (index < count);
				}
			}
		}

		#endregion

		#region helper methods 

		/// <summary>
		/// Must run before any Advise, since add depends on both fields it sets.
		/// </summary>
		private void Init()
		{
			IConnectionPoint tmpConnectionPoint = null;
			// The ID of the event interface implemented by IAvoidItemsDownloadEvents_SinkHelper.
			Guid tmpIID = new Guid(0xBDBEA09Fu, 0xAF5D, 0x4848, 0xBF, 0x42, 0xCB, 0xDA, 0x67, 0x34, 0xEF, 1);
			this.m_ConnectionPointContainer.FindConnectionPoint(ref tmpIID, out tmpConnectionPoint);
			m_ConnectionPoint = tmpConnectionPoint;
			m_aEventSinkHelpers = new System.Collections.ArrayList();
		}

		public void Dispose()
		{
			Finalize();
			GC.SuppressFinalize(this);
		}

		#endregion

		#region Constructor 

		public IAvoidItemsDownloadEvents_EventProvider(object container)
		{
			this.m_ConnectionPointContainer = (IConnectionPointContainer)container;
		}

		#endregion

		#region Member variables 

		IConnectionPointContainer m_ConnectionPointContainer;
		System.Collections.ArrayList m_aEventSinkHelpers;
		IConnectionPoint m_ConnectionPoint;

		#endregion
	}
	internal sealed partial class IMobileBaseManageEvents_EventProvider :
			IMobileBaseManageEvents_Event, IDisposable
	{
		#region dynamic Sink management 

		
		/// <summary>
		/// Each Enabled handler becomes its own advised sink, so removal must be matched one
		/// handler at a time.
		/// </summary>
		public void add_Enabled(IMobileBaseManageEvents_EnabledEventHandler eventHandler)
		{
			lock (this)
			{
				if (m_ConnectionPoint == null) { Init(); }
				IMobileBaseManageEvents_SinkHelper sinkObject = new IMobileBaseManageEvents_SinkHelper();
				int cookie = 0;
				m_ConnectionPoint.Advise(sinkObject, out cookie);
				sinkObject.m_dwCookie = cookie;
				sinkObject.m_EnabledDelegate = eventHandler;
				m_aEventSinkHelpers.Add(sinkObject);
			}
		}
		
		/// <summary>
		/// Uses the same single-match removal as the other providers, and releases the point when
		/// the last sink goes.
		/// </summary>
		public void remove_Enabled(IMobileBaseManageEvents_EnabledEventHandler eventHandler)
		{
			lock (this)
			{
				if (m_aEventSinkHelpers == null) { return; }
				int count = m_aEventSinkHelpers.Count;
				int index = 0;
				if (0 < count)
				{
					do
					{
						IMobileBaseManageEvents_SinkHelper oSink = ((IMobileBaseManageEvents_SinkHelper)(m_aEventSinkHelpers[index]));
						if (oSink.m_EnabledDelegate != null)
						{
							if (oSink.m_EnabledDelegate.Equals(eventHandler))
							{
								m_aEventSinkHelpers.RemoveAt(index);
								m_ConnectionPoint.Unadvise(oSink.m_dwCookie);
								if (count <= 1)
								{
									Marshal.ReleaseComObject(m_ConnectionPoint);
									m_ConnectionPoint = null;
									m_aEventSinkHelpers = null;
								}
								break;
							}
						}
						index++;
					}
					while (index < count);
				}
			}
		}

		#endregion

		#region helper methods 

		/// <summary>
		/// Looks up the connection point and starts an empty sink list.
		/// </summary>
		private void Init()
		{
			IConnectionPoint tmpConnectionPoint = null;
			// The ID of the event interface implemented by IMobileBaseManageEvents_SinkHelper.
			Guid tmpIID = new Guid(0xB7F9D266u, 0xAC76, 0x4D47, 0xBC, 0xCB, 130, 0x49, 0x7F, 80, 0x9A, 0x9D);
			this.m_ConnectionPointContainer.FindConnectionPoint(ref tmpIID, out tmpConnectionPoint);
			m_ConnectionPoint = tmpConnectionPoint;
			m_aEventSinkHelpers = new System.Collections.ArrayList();
		}

		public void Dispose()
		{
			Finalize();
			GC.SuppressFinalize(this);
		}

		#endregion

		#region Constructor 

		public IMobileBaseManageEvents_EventProvider(object container)
		{
			this.m_ConnectionPointContainer = (IConnectionPointContainer)container;
		}

		#endregion

		#region Member variables 

		IConnectionPointContainer m_ConnectionPointContainer;
		System.Collections.ArrayList m_aEventSinkHelpers;
		IConnectionPoint m_ConnectionPoint;

		#endregion
	}
	internal sealed partial class IElectionEvents_EventProvider :
			IElectionEvents_Event, IDisposable
	{
		#region dynamic Sink management 

		
		/// <summary>
		/// The first of four event types that share one connection point and one lock in this
		/// provider.
		/// </summary>
		public void add_KeyStatus(IElectionEvents_KeyStatusEventHandler eventHandler)
		{
			lock (this)
			{
				if (m_ConnectionPoint == null) { Init(); }
				IElectionEvents_SinkHelper sinkObject = new IElectionEvents_SinkHelper();
				int cookie = 0;
				m_ConnectionPoint.Advise(sinkObject, out cookie);
				sinkObject.m_dwCookie = cookie;
				sinkObject.m_KeyStatusDelegate = eventHandler;
				m_aEventSinkHelpers.Add(sinkObject);
			}
		}
		
		/// <summary>
		/// The count here includes sinks for all four Election events. Example: with one KeyStatus
		/// sink and two Elector sinks, removing the KeyStatus handler sees count 3 and keeps the
		/// connection point.
		/// </summary>
		public void remove_KeyStatus(IElectionEvents_KeyStatusEventHandler eventHandler)
		{
			lock (this)
			{
				if (m_aEventSinkHelpers == null) { return; }
				int count = m_aEventSinkHelpers.Count;
				int index = 0;
				if (0 < count)
				{
					do
					{
						IElectionEvents_SinkHelper oSink = ((IElectionEvents_SinkHelper)(m_aEventSinkHelpers[index]));
						if (oSink.m_KeyStatusDelegate != null)
						{
							if (oSink.m_KeyStatusDelegate.Equals(eventHandler))
							{
								m_aEventSinkHelpers.RemoveAt(index);
								m_ConnectionPoint.Unadvise(oSink.m_dwCookie);
								if (count <= 1)
								{
									Marshal.ReleaseComObject(m_ConnectionPoint);
									m_ConnectionPoint = null;
									m_aEventSinkHelpers = null;
								}
								break;
							}
						}
						index++;
					}
					while (index < count);
				}
			}
		}
		
		/// <summary>
		/// The new sink carries only the DataDownload delegate. Its KeyStatus, Elector and Referrer
		/// callbacks do nothing.
		/// </summary>
		public void add_DataDownload(IElectionEvents_DataDownloadEventHandler eventHandler)
		{
			lock (this)
			{
				if (m_ConnectionPoint == null) { Init(); }
				IElectionEvents_SinkHelper sinkObject = new IElectionEvents_SinkHelper();
				int cookie = 0;
				m_ConnectionPoint.Advise(sinkObject, out cookie);
				sinkObject.m_dwCookie = cookie;
				sinkObject.m_DataDownloadDelegate = eventHandler;
				m_aEventSinkHelpers.Add(sinkObject);
			}
		}
		
		/// <summary>
		/// Looks only at DataDownload delegates. Sinks for the other three events are passed over,
		/// even if they hold an equal delegate.
		/// </summary>
		public void remove_DataDownload(IElectionEvents_DataDownloadEventHandler eventHandler)
		{
			lock (this)
			{
				if (m_aEventSinkHelpers == null) { return; }
				int count = m_aEventSinkHelpers.Count;
				int index = 0;
				if (0 < count)
				{
					do
					{
						IElectionEvents_SinkHelper oSink = ((IElectionEvents_SinkHelper)(m_aEventSinkHelpers[index]));
						if (oSink.m_DataDownloadDelegate != null)
						{
							if (oSink.m_DataDownloadDelegate.Equals(eventHandler))
							{
								m_aEventSinkHelpers.RemoveAt(index);
								m_ConnectionPoint.Unadvise(oSink.m_dwCookie);
								if (count <= 1)
								{
									Marshal.ReleaseComObject(m_ConnectionPoint);
									m_ConnectionPoint = null;
									m_aEventSinkHelpers = null;
								}
								break;
							}
						}
						index++;
					}
					while (index < count);
				}
			}
		}
		
		/// <summary>
		/// Advised the same way as the other three events, so an Elector handler has its own
		/// cookie.
		/// </summary>
		public void add_Elector(IElectionEvents_ElectorEventHandler eventHandler)
		{
			lock (this)
			{
				if (m_ConnectionPoint == null) { Init(); }
				IElectionEvents_SinkHelper sinkObject = new IElectionEvents_SinkHelper();
				int cookie = 0;
				m_ConnectionPoint.Advise(sinkObject, out cookie);
				sinkObject.m_dwCookie = cookie;
				sinkObject.m_ElectorDelegate = eventHandler;
				m_aEventSinkHelpers.Add(sinkObject);
			}
		}
		
		/// <summary>
		/// Removing the last remaining sink of any of the four events releases the shared
		/// connection point.
		/// </summary>
		public void remove_Elector(IElectionEvents_ElectorEventHandler eventHandler)
		{
			lock (this)
			{
				if (m_aEventSinkHelpers == null) { return; }
				int count = m_aEventSinkHelpers.Count;
				int index = 0;
				if (0 < count)
				{
					do
					{
						IElectionEvents_SinkHelper oSink = ((IElectionEvents_SinkHelper)(m_aEventSinkHelpers[index]));
						if (oSink.m_ElectorDelegate != null)
						{
							if (oSink.m_ElectorDelegate.Equals(eventHandler))
							{
								m_aEventSinkHelpers.RemoveAt(index);
								m_ConnectionPoint.Unadvise(oSink.m_dwCookie);
								if (count <= 1)
								{
									Marshal.ReleaseComObject(m_ConnectionPoint);
									m_ConnectionPoint = null;
									m_aEventSinkHelpers = null;
								}
								break;
							}
						}
						index++;
					}
					while (index < count);
				}
			}
		}
		
		/// <summary>
		/// Referrer handlers receive all six arguments as passed by the source, through
		/// IElectionEvents_SinkHelper.Referrer.
		/// </summary>
		public void add_Referrer(IElectionEvents_ReferrerEventHandler eventHandler)
		{
			lock (this)
			{
				if (m_ConnectionPoint == null) { Init(); }
				IElectionEvents_SinkHelper sinkObject = new IElectionEvents_SinkHelper();
				int cookie = 0;
				m_ConnectionPoint.Advise(sinkObject, out cookie);
				sinkObject.m_dwCookie = cookie;
				sinkObject.m_ReferrerDelegate = eventHandler;
				m_aEventSinkHelpers.Add(sinkObject);
			}
		}
		
		/// <summary>
		/// After a full release, the next add of any of the four events calls Init again.
		/// </summary>
		public void remove_Referrer(IElectionEvents_ReferrerEventHandler eventHandler)
		{
			lock (this)
			{
				if (m_aEventSinkHelpers == null) { return; }
				int count = m_aEventSinkHelpers.Count;
				int index = 0;
				if (0 < count)
				{
					do
					{
						IElectionEvents_SinkHelper oSink = ((IElectionEvents_SinkHelper)(m_aEventSinkHelpers[index]));
						if (oSink.m_ReferrerDelegate != null)
						{
							if (oSink.m_ReferrerDelegate.Equals(eventHandler))
							{
								m_aEventSinkHelpers.RemoveAt(index);
								m_ConnectionPoint.Unadvise(oSink.m_dwCookie);
								if (count <= 1)
								{
									Marshal.ReleaseComObject(m_ConnectionPoint);
									m_ConnectionPoint = null;
									m_aEventSinkHelpers = null;
								}
								break;
							}
						}
						index++;
					}
					while (index < count);
				}
			}
		}

		#endregion

		#region helper methods 

		/// <summary>
		/// Shared by all four add methods, and called whenever the connection point is null.
		/// </summary>
		private void Init()
		{
			IConnectionPoint tmpConnectionPoint = null;
			// The ID of the event interface implemented by IElectionEvents_SinkHelper.
			Guid tmpIID = new Guid(0x58D2925Cu, 0x342F, 0x4BB7, 0xA8, 5, 0x24, 0xDA, 0x6A, 166, 0x8F, 0x91);
			this.m_ConnectionPointContainer.FindConnectionPoint(ref tmpIID, out tmpConnectionPoint);
			m_ConnectionPoint = tmpConnectionPoint;
			m_aEventSinkHelpers = new System.Collections.ArrayList();
		}

		/// <summary>
		/// Runs Finalize directly and then stops the garbage collector from running the finalizer
		/// later.
		/// </summary>
		public void Dispose()
		{
			Finalize();
			GC.SuppressFinalize(this);
		}

		#endregion

		#region Constructor 

		/// <summary>
		/// Throws InvalidCastException for a container without IConnectionPointContainer, before
		/// any handler is added.
		/// </summary>
		public IElectionEvents_EventProvider(object container)
		{
			this.m_ConnectionPointContainer = (IConnectionPointContainer)container;
		}

		#endregion

		#region Member variables 

		IConnectionPointContainer m_ConnectionPointContainer;
		/// <summary>
		/// One list for the sinks of all four events, which is what ties their removal counts
		/// together.
		/// </summary>
		System.Collections.ArrayList m_aEventSinkHelpers;
		IConnectionPoint m_ConnectionPoint;

		#endregion
	}

	#endregion

}
