/*
 * Bridges COM connection-point events from five source interfaces to .NET delegates. Each
 * interface has two parts. A sink helper is a COM-visible object that implements the source
 * interface and passes each incoming call to the single delegate it holds. An event provider
 * lazily finds the connection point on the wrapped container, advises one new helper per added
 * handler, and keeps the helpers with their cookies in a list, all under a lock. Removing a
 * handler scans that list and unadvises the first matching helper; when the list empties, the
 * provider releases the connection point and resets its state, so the next add looks the
 * connection point up again.
 */
namespace TorteNix {
  using System;
  using System.Runtime.InteropServices;
  using System.Runtime.InteropServices.ComTypes;
  using System.Diagnostics.CodeAnalysis;
  using System.Security;
  
  
  /// <summary>
  /// Hidden in the type library and given no class interface, so COM sees this object only through
  /// the event interface it implements; the connection point calls DataDownload on every helper it
  /// has been advised with.
  /// </summary>
  [TypeLibType(TypeLibTypeFlags.FHidden)]
  [ClassInterface(ClassInterfaceType.None)]
  public sealed class IEvaluationRuleExplainEvents_SinkHelper : IEvaluationRuleExplainEvents {
    
    /// <summary>
    /// The handler this helper forwards to; add_DataDownload sets it right after Advise, so a call
    /// arriving before then finds null and is dropped.
    /// </summary>
    public IEvaluationRuleExplainEvents_DataDownloadEventHandler m_DataDownloadDelegate;
    
    /// <summary>
    /// Cookie returned by Advise for this helper, kept so remove_DataDownload can hand it to
    /// Unadvise.
    /// </summary>
    public int m_dwCookie;
    
    /// <summary>
    /// Called by the COM source; passes the arguments unchanged to the stored handler and does
    /// nothing while none is set.
    /// </summary>
    public void DataDownload(int downloaded, int total, string message) {
      if ((m_DataDownloadDelegate != null)) {
        m_DataDownloadDelegate(downloaded, total, message);
      }
    }
    
    /// <summary>
    /// Internal, so only this assembly creates helpers; the provider fills both fields after
    /// construction.
    /// </summary>
    internal IEvaluationRuleExplainEvents_SinkHelper() {
      m_dwCookie = 0;
      m_DataDownloadDelegate = null;
    }
  }
  
  internal sealed partial class IEvaluationRuleExplainEvents_EventProvider : IEvaluationRuleExplainEvents_Event, System.IDisposable {
    
    /// <summary>
    /// The wrapped COM object, cast in the constructor; only Init uses it, to look up the
    /// connection point.
    /// </summary>
    private IConnectionPointContainer m_ConnectionPointContainer;
    
    /// <summary>
    /// One helper per successful add, in add order; null both before the first add and after the
    /// last remove, which remove_DataDownload treats as nothing subscribed.
    /// </summary>
    private System.Collections.ArrayList m_aEventSinkHelpers;
    
    /// <summary>
    /// Null until the first add and again after the last helper is removed; add_DataDownload takes
    /// null as the signal to call Init.
    /// </summary>
    private IConnectionPoint m_ConnectionPoint;
    
    /// <summary>
    /// Looks up the connection point for the event interface whose 16-byte id is built below, and
    /// starts an empty helper list. Called only from the add methods inside the lock, and only when
    /// no connection point is held.
    /// </summary>
    private void Init() {
      IConnectionPoint tmp = default(IConnectionPoint);
      Guid tmp2 = new Guid(new byte[] {
              238,
              197,
              211,
              3,
              42,
              192,
              2,
              79,
              162,
              251,
              69,
              199,
              223,
              20,
              67,
              223});
      // Asks the container for the connection point matching that id; the result replaces any
      // earlier, already released reference.
      m_ConnectionPointContainer.FindConnectionPoint(ref tmp2, out tmp);
      m_ConnectionPoint = tmp;
      // A fresh list on each Init, so helpers from an earlier, fully released subscription never
      // mix with new ones.
      m_aEventSinkHelpers = new System.Collections.ArrayList();
    }
    
    /// <summary>
    /// Each call creates a separate helper and COM subscription, even when h was already added; a
    /// handler added twice runs twice per event and needs two removes.
    /// </summary>
    public void add_DataDownload(IEvaluationRuleExplainEvents_DataDownloadEventHandler h) {
      // Locking the provider serialises adds and removes, so Init runs once per subscription cycle
      // and the list and connection point always change together.
      lock(this) {
        if ((m_ConnectionPoint == null)) {
          this.Init();
        }
        IEvaluationRuleExplainEvents_SinkHelper sinkHelper = new IEvaluationRuleExplainEvents_SinkHelper();
        int cookie = 0;
        // Advise registers the helper with the source and yields its cookie; if it throws, the
        // helper never enters the list.
        m_ConnectionPoint.Advise(sinkHelper, out cookie);
        sinkHelper.m_dwCookie = cookie;
        sinkHelper.m_DataDownloadDelegate = h;
        m_aEventSinkHelpers.Add(sinkHelper);
      }
    }
    
    /// <summary>
    /// Removes one subscription for h: the first helper, in add order, whose delegate equals h. A
    /// handler that was never added, or was already removed, leaves everything unchanged.
    /// </summary>
    public void remove_DataDownload(IEvaluationRuleExplainEvents_DataDownloadEventHandler h) {
      lock(this) {
        // A null list means nothing is subscribed: either no add has happened yet or the last
        // helper was already removed.
        if ((m_aEventSinkHelpers == null)) {
          return;
        }
        for (int i = 0; (i < m_aEventSinkHelpers.Count); i = (i + 1)) {
          IEvaluationRuleExplainEvents_SinkHelper sinkHelper = ((IEvaluationRuleExplainEvents_SinkHelper)(m_aEventSinkHelpers[i]));
          if ((sinkHelper.m_DataDownloadDelegate != null)) {
            // Delegate equality compares target, method and invocation list, so a new delegate
            // built from the same method on the same object still matches.
            if (sinkHelper.m_DataDownloadDelegate.Equals(h)) {
              // Taken out of the list before Unadvise; the break right after stops the loop from
              // reading shifted indexes.
              m_aEventSinkHelpers.RemoveAt(i);
              m_ConnectionPoint.Unadvise(sinkHelper.m_dwCookie);
              // Example: after adding A then B, the list is [A, B]; removing A leaves [B];
              // removing B empties it, so the connection point is released here and both fields go
              // null, and a later add runs Init again.
              if ((m_aEventSinkHelpers.Count == 0)) {
                Marshal.ReleaseComObject(m_ConnectionPoint);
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
    /// Only stores the container; the cast throws InvalidCastException if the object lacks
    /// IConnectionPointContainer, and no COM lookup happens until the first add.
    /// </summary>
    public IEvaluationRuleExplainEvents_EventProvider(object container) {
      m_ConnectionPointContainer = ((IConnectionPointContainer)(container));
    }
    
    /// <summary>
    /// Calls Finalize directly, then GC.SuppressFinalize keeps the garbage collector from running
    /// it a second time for this object.
    /// </summary>
    public void Dispose() {
      this.Finalize();
      System.GC.SuppressFinalize(this);
    }
  }
  
  /// <summary>
  /// Sink for a source with three callbacks. Each add creates one helper and sets only the delegate
  /// field for its own event, so the source's calls to the other two methods on that helper reach
  /// null fields and are ignored.
  /// </summary>
  [TypeLibType(TypeLibTypeFlags.FHidden)]
  [ClassInterface(ClassInterfaceType.None)]
  public sealed class IEvaluationEvents_SinkHelper : IEvaluationEvents {
    
    /// <summary>
    /// Set only by add_KeyStatus.
    /// </summary>
    public IEvaluationEvents_KeyStatusEventHandler m_KeyStatusDelegate;
    
    /// <summary>
    /// Set only by add_DataDownload.
    /// </summary>
    public IEvaluationEvents_DataDownloadEventHandler m_DataDownloadDelegate;
    
    /// <summary>
    /// Set only by add_KeyStatusSN.
    /// </summary>
    public IEvaluationEvents_KeyStatusSNEventHandler m_KeyStatusSNDelegate;
    
    /// <summary>
    /// Advise cookie, passed back to Unadvise by whichever remove method matches this helper.
    /// </summary>
    public int m_dwCookie;
    
    /// <summary>
    /// Forwards sequence, status and message as received; no-op without a handler.
    /// </summary>
    public void KeyStatus(string sequence, int status, string message) {
      if ((m_KeyStatusDelegate != null)) {
        m_KeyStatusDelegate(sequence, status, message);
      }
    }
    
    public void DataDownload(int downloaded, int total, string message) {
      if ((m_DataDownloadDelegate != null)) {
        m_DataDownloadDelegate(downloaded, total, message);
      }
    }
    
    /// <summary>
    /// Forwards all four values, including the double progress, unchanged; no-op without a handler.
    /// </summary>
    public void KeyStatusSN(string sequence, string SN, string message, double progress) {
      if ((m_KeyStatusSNDelegate != null)) {
        m_KeyStatusSNDelegate(sequence, SN, message, progress);
      }
    }
    
    /// <summary>
    /// Starts with every delegate null; the provider assigns exactly one after Advise.
    /// </summary>
    internal IEvaluationEvents_SinkHelper() {
      m_dwCookie = 0;
      m_KeyStatusDelegate = null;
      m_DataDownloadDelegate = null;
      m_KeyStatusSNDelegate = null;
    }
  }
  
  internal sealed partial class IEvaluationEvents_EventProvider : IEvaluationEvents_Event, System.IDisposable {
    
    /// <summary>
    /// Cast once in the constructor and used only by Init.
    /// </summary>
    private IConnectionPointContainer m_ConnectionPointContainer;
    
    /// <summary>
    /// Shared by all three events, so it mixes helpers of different kinds; null when nothing of any
    /// kind is subscribed.
    /// </summary>
    private System.Collections.ArrayList m_aEventSinkHelpers;
    
    /// <summary>
    /// Also shared by the three events; null means the next add of any kind must call Init.
    /// </summary>
    private IConnectionPoint m_ConnectionPoint;
    
    /// <summary>
    /// Same steps as the Init above, with this interface's own 16-byte id.
    /// </summary>
    private void Init() {
      IConnectionPoint tmp = default(IConnectionPoint);
      Guid tmp2 = new Guid(new byte[] {
              60,
              23,
              31,
              106,
              234,
              222,
              64,
              77,
              179,
              4,
              10,
              42,
              119,
              198,
              127,
              160});
      m_ConnectionPointContainer.FindConnectionPoint(ref tmp2, out tmp);
      m_ConnectionPoint = tmp;
      m_aEventSinkHelpers = new System.Collections.ArrayList();
    }
    
    /// <summary>
    /// Same sequence as add_DataDownload in the first provider: Init if needed, Advise, then store
    /// the cookie and the handler.
    /// </summary>
    public void add_KeyStatus(IEvaluationEvents_KeyStatusEventHandler h) {
      lock(this) {
        if ((m_ConnectionPoint == null)) {
          this.Init();
        }
        IEvaluationEvents_SinkHelper sinkHelper = new IEvaluationEvents_SinkHelper();
        int cookie = 0;
        m_ConnectionPoint.Advise(sinkHelper, out cookie);
        sinkHelper.m_dwCookie = cookie;
        // Only the KeyStatus field is set, so this helper forwards nothing else.
        sinkHelper.m_KeyStatusDelegate = h;
        m_aEventSinkHelpers.Add(sinkHelper);
      }
    }
    
    /// <summary>
    /// Compares only m_KeyStatusDelegate, so a helper made by add_DataDownload or add_KeyStatusSN
    /// is skipped even if it wraps an equal delegate.
    /// </summary>
    public void remove_KeyStatus(IEvaluationEvents_KeyStatusEventHandler h) {
      lock(this) {
        if ((m_aEventSinkHelpers == null)) {
          return;
        }
        for (int i = 0; (i < m_aEventSinkHelpers.Count); i = (i + 1)) {
          IEvaluationEvents_SinkHelper sinkHelper = ((IEvaluationEvents_SinkHelper)(m_aEventSinkHelpers[i]));
          if ((sinkHelper.m_KeyStatusDelegate != null)) {
            if (sinkHelper.m_KeyStatusDelegate.Equals(h)) {
              m_aEventSinkHelpers.RemoveAt(i);
              m_ConnectionPoint.Unadvise(sinkHelper.m_dwCookie);
              // Counts helpers of all three kinds: with one KeyStatus and one DataDownload
              // handler, removing the KeyStatus one keeps the connection point alive.
              if ((m_aEventSinkHelpers.Count == 0)) {
                Marshal.ReleaseComObject(m_ConnectionPoint);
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
    /// Shares the connection point and list with the KeyStatus and KeyStatusSN subscriptions.
    /// </summary>
    public void add_DataDownload(IEvaluationEvents_DataDownloadEventHandler h) {
      lock(this) {
        if ((m_ConnectionPoint == null)) {
          this.Init();
        }
        IEvaluationEvents_SinkHelper sinkHelper = new IEvaluationEvents_SinkHelper();
        int cookie = 0;
        m_ConnectionPoint.Advise(sinkHelper, out cookie);
        sinkHelper.m_dwCookie = cookie;
        sinkHelper.m_DataDownloadDelegate = h;
        m_aEventSinkHelpers.Add(sinkHelper);
      }
    }
    
    /// <summary>
    /// Matches only helpers whose DataDownload field equals h, removing the first such one.
    /// </summary>
    public void remove_DataDownload(IEvaluationEvents_DataDownloadEventHandler h) {
      lock(this) {
        if ((m_aEventSinkHelpers == null)) {
          return;
        }
        for (int i = 0; (i < m_aEventSinkHelpers.Count); i = (i + 1)) {
          IEvaluationEvents_SinkHelper sinkHelper = ((IEvaluationEvents_SinkHelper)(m_aEventSinkHelpers[i]));
          if ((sinkHelper.m_DataDownloadDelegate != null)) {
            if (sinkHelper.m_DataDownloadDelegate.Equals(h)) {
              m_aEventSinkHelpers.RemoveAt(i);
              m_ConnectionPoint.Unadvise(sinkHelper.m_dwCookie);
              if ((m_aEventSinkHelpers.Count == 0)) {
                Marshal.ReleaseComObject(m_ConnectionPoint);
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
    /// Creates a helper that forwards only KeyStatusSN calls.
    /// </summary>
    public void add_KeyStatusSN(IEvaluationEvents_KeyStatusSNEventHandler h) {
      lock(this) {
        if ((m_ConnectionPoint == null)) {
          this.Init();
        }
        IEvaluationEvents_SinkHelper sinkHelper = new IEvaluationEvents_SinkHelper();
        int cookie = 0;
        m_ConnectionPoint.Advise(sinkHelper, out cookie);
        sinkHelper.m_dwCookie = cookie;
        sinkHelper.m_KeyStatusSNDelegate = h;
        m_aEventSinkHelpers.Add(sinkHelper);
      }
    }
    
    /// <summary>
    /// Matches on m_KeyStatusSNDelegate only; releases the connection point once no helper of any
    /// kind remains.
    /// </summary>
    public void remove_KeyStatusSN(IEvaluationEvents_KeyStatusSNEventHandler h) {
      lock(this) {
        if ((m_aEventSinkHelpers == null)) {
          return;
        }
        for (int i = 0; (i < m_aEventSinkHelpers.Count); i = (i + 1)) {
          IEvaluationEvents_SinkHelper sinkHelper = ((IEvaluationEvents_SinkHelper)(m_aEventSinkHelpers[i]));
          if ((sinkHelper.m_KeyStatusSNDelegate != null)) {
            if (sinkHelper.m_KeyStatusSNDelegate.Equals(h)) {
              m_aEventSinkHelpers.RemoveAt(i);
              m_ConnectionPoint.Unadvise(sinkHelper.m_dwCookie);
              if ((m_aEventSinkHelpers.Count == 0)) {
                Marshal.ReleaseComObject(m_ConnectionPoint);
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
    /// Stores the container; the cast fails immediately if it is not a connection-point container.
    /// </summary>
    public IEvaluationEvents_EventProvider(object container) {
      m_ConnectionPointContainer = ((IConnectionPointContainer)(container));
    }
    
    /// <summary>
    /// Same pattern as the first provider's Dispose.
    /// </summary>
    public void Dispose() {
      this.Finalize();
      System.GC.SuppressFinalize(this);
    }
  }
  
  /// <summary>
  /// Sink whose KeyStatus callback also carries an int index; each helper forwards only the event
  /// whose delegate its provider set.
  /// </summary>
  [TypeLibType(TypeLibTypeFlags.FHidden)]
  [ClassInterface(ClassInterfaceType.None)]
  public sealed class IMultipleAssessEvents_SinkHelper : IMultipleAssessEvents {
    
    /// <summary>
    /// Set by add_KeyStatus; null in helpers made for DataDownload.
    /// </summary>
    public IMultipleAssessEvents_KeyStatusEventHandler m_KeyStatusDelegate;
    
    /// <summary>
    /// Set by add_DataDownload; null in helpers made for KeyStatus.
    /// </summary>
    public IMultipleAssessEvents_DataDownloadEventHandler m_DataDownloadDelegate;
    
    public int m_dwCookie;
    
    /// <summary>
    /// Forwards all four arguments in the same order.
    /// </summary>
    public void KeyStatus(string sequence, int status, int index, string message) {
      if ((m_KeyStatusDelegate != null)) {
        m_KeyStatusDelegate(sequence, status, index, message);
      }
    }
    
    public void DataDownload(int downloaded, int total, string message) {
      if ((m_DataDownloadDelegate != null)) {
        m_DataDownloadDelegate(downloaded, total, message);
      }
    }
    
    internal IMultipleAssessEvents_SinkHelper() {
      m_dwCookie = 0;
      m_KeyStatusDelegate = null;
      m_DataDownloadDelegate = null;
    }
  }
  
  internal sealed partial class IMultipleAssessEvents_EventProvider : IMultipleAssessEvents_Event, System.IDisposable {
    
    private IConnectionPointContainer m_ConnectionPointContainer;
    
    private System.Collections.ArrayList m_aEventSinkHelpers;
    
    private IConnectionPoint m_ConnectionPoint;
    
    /// <summary>
    /// Looks up this interface's own connection point id and resets the list.
    /// </summary>
    private void Init() {
      IConnectionPoint tmp = default(IConnectionPoint);
      Guid tmp2 = new Guid(new byte[] {
              115,
              212,
              231,
              64,
              225,
              80,
              94,
              74,
              168,
              227,
              19,
              83,
              135,
              117,
              63,
              255});
      m_ConnectionPointContainer.FindConnectionPoint(ref tmp2, out tmp);
      m_ConnectionPoint = tmp;
      m_aEventSinkHelpers = new System.Collections.ArrayList();
    }
    
    /// <summary>
    /// One new helper and cookie per call, duplicates included.
    /// </summary>
    public void add_KeyStatus(IMultipleAssessEvents_KeyStatusEventHandler h) {
      lock(this) {
        if ((m_ConnectionPoint == null)) {
          this.Init();
        }
        IMultipleAssessEvents_SinkHelper sinkHelper = new IMultipleAssessEvents_SinkHelper();
        int cookie = 0;
        m_ConnectionPoint.Advise(sinkHelper, out cookie);
        sinkHelper.m_dwCookie = cookie;
        sinkHelper.m_KeyStatusDelegate = h;
        m_aEventSinkHelpers.Add(sinkHelper);
      }
    }
    
    /// <summary>
    /// Removes the first KeyStatus helper equal to h; release happens only when the list is empty.
    /// </summary>
    public void remove_KeyStatus(IMultipleAssessEvents_KeyStatusEventHandler h) {
      lock(this) {
        if ((m_aEventSinkHelpers == null)) {
          return;
        }
        for (int i = 0; (i < m_aEventSinkHelpers.Count); i = (i + 1)) {
          IMultipleAssessEvents_SinkHelper sinkHelper = ((IMultipleAssessEvents_SinkHelper)(m_aEventSinkHelpers[i]));
          if ((sinkHelper.m_KeyStatusDelegate != null)) {
            if (sinkHelper.m_KeyStatusDelegate.Equals(h)) {
              m_aEventSinkHelpers.RemoveAt(i);
              m_ConnectionPoint.Unadvise(sinkHelper.m_dwCookie);
              if ((m_aEventSinkHelpers.Count == 0)) {
                Marshal.ReleaseComObject(m_ConnectionPoint);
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
    /// Adds a DataDownload subscription on the shared connection point.
    /// </summary>
    public void add_DataDownload(IMultipleAssessEvents_DataDownloadEventHandler h) {
      lock(this) {
        if ((m_ConnectionPoint == null)) {
          this.Init();
        }
        IMultipleAssessEvents_SinkHelper sinkHelper = new IMultipleAssessEvents_SinkHelper();
        int cookie = 0;
        m_ConnectionPoint.Advise(sinkHelper, out cookie);
        sinkHelper.m_dwCookie = cookie;
        sinkHelper.m_DataDownloadDelegate = h;
        m_aEventSinkHelpers.Add(sinkHelper);
      }
    }
    
    /// <summary>
    /// Ignores KeyStatus helpers while searching, even if they hold an equal delegate.
    /// </summary>
    public void remove_DataDownload(IMultipleAssessEvents_DataDownloadEventHandler h) {
      lock(this) {
        if ((m_aEventSinkHelpers == null)) {
          return;
        }
        for (int i = 0; (i < m_aEventSinkHelpers.Count); i = (i + 1)) {
          IMultipleAssessEvents_SinkHelper sinkHelper = ((IMultipleAssessEvents_SinkHelper)(m_aEventSinkHelpers[i]));
          if ((sinkHelper.m_DataDownloadDelegate != null)) {
            if (sinkHelper.m_DataDownloadDelegate.Equals(h)) {
              m_aEventSinkHelpers.RemoveAt(i);
              m_ConnectionPoint.Unadvise(sinkHelper.m_dwCookie);
              if ((m_aEventSinkHelpers.Count == 0)) {
                Marshal.ReleaseComObject(m_ConnectionPoint);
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
    /// No COM call here; the connection point is found on the first add.
    /// </summary>
    public IMultipleAssessEvents_EventProvider(object container) {
      m_ConnectionPointContainer = ((IConnectionPointContainer)(container));
    }
    
    public void Dispose() {
      this.Finalize();
      System.GC.SuppressFinalize(this);
    }
  }
  
  /// <summary>
  /// Sink where both callbacks carry a double progress value; each is forwarded only if its
  /// delegate is set.
  /// </summary>
  [TypeLibType(TypeLibTypeFlags.FHidden)]
  [ClassInterface(ClassInterfaceType.None)]
  public sealed class INumberEvents_SinkHelper : INumberEvents {
    
    public INumberEvents_KeyStatusEventHandler m_KeyStatusDelegate;
    
    public INumberEvents_KeyStatusSNEventHandler m_KeyStatusSNDelegate;
    
    public int m_dwCookie;
    
    /// <summary>
    /// Forwards sequence, status, message and progress unchanged.
    /// </summary>
    public void KeyStatus(string sequence, int status, string message, double progress) {
      if ((m_KeyStatusDelegate != null)) {
        m_KeyStatusDelegate(sequence, status, message, progress);
      }
    }
    
    /// <summary>
    /// Forwards sequence, SN, message and progress unchanged.
    /// </summary>
    public void KeyStatusSN(string sequence, string SN, string message, double progress) {
      if ((m_KeyStatusSNDelegate != null)) {
        m_KeyStatusSNDelegate(sequence, SN, message, progress);
      }
    }
    
    internal INumberEvents_SinkHelper() {
      m_dwCookie = 0;
      m_KeyStatusDelegate = null;
      m_KeyStatusSNDelegate = null;
    }
  }
  
  internal sealed partial class INumberEvents_EventProvider : INumberEvents_Event, System.IDisposable {
    
    private IConnectionPointContainer m_ConnectionPointContainer;
    
    private System.Collections.ArrayList m_aEventSinkHelpers;
    
    private IConnectionPoint m_ConnectionPoint;
    
    /// <summary>
    /// Uses this interface's own 16-byte connection point id.
    /// </summary>
    private void Init() {
      IConnectionPoint tmp = default(IConnectionPoint);
      Guid tmp2 = new Guid(new byte[] {
              185,
              249,
              205,
              16,
              36,
              232,
              53,
              65,
              180,
              26,
              19,
              232,
              143,
              177,
              0,
              17});
      m_ConnectionPointContainer.FindConnectionPoint(ref tmp2, out tmp);
      m_ConnectionPoint = tmp;
      m_aEventSinkHelpers = new System.Collections.ArrayList();
    }
    
    /// <summary>
    /// Sets only m_KeyStatusDelegate on the new helper.
    /// </summary>
    public void add_KeyStatus(INumberEvents_KeyStatusEventHandler h) {
      lock(this) {
        if ((m_ConnectionPoint == null)) {
          this.Init();
        }
        INumberEvents_SinkHelper sinkHelper = new INumberEvents_SinkHelper();
        int cookie = 0;
        m_ConnectionPoint.Advise(sinkHelper, out cookie);
        sinkHelper.m_dwCookie = cookie;
        sinkHelper.m_KeyStatusDelegate = h;
        m_aEventSinkHelpers.Add(sinkHelper);
      }
    }
    
    /// <summary>
    /// First match in add order is removed; later duplicates of h stay subscribed.
    /// </summary>
    public void remove_KeyStatus(INumberEvents_KeyStatusEventHandler h) {
      lock(this) {
        if ((m_aEventSinkHelpers == null)) {
          return;
        }
        for (int i = 0; (i < m_aEventSinkHelpers.Count); i = (i + 1)) {
          INumberEvents_SinkHelper sinkHelper = ((INumberEvents_SinkHelper)(m_aEventSinkHelpers[i]));
          if ((sinkHelper.m_KeyStatusDelegate != null)) {
            if (sinkHelper.m_KeyStatusDelegate.Equals(h)) {
              m_aEventSinkHelpers.RemoveAt(i);
              m_ConnectionPoint.Unadvise(sinkHelper.m_dwCookie);
              if ((m_aEventSinkHelpers.Count == 0)) {
                Marshal.ReleaseComObject(m_ConnectionPoint);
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
    /// Sets only m_KeyStatusSNDelegate on the new helper.
    /// </summary>
    public void add_KeyStatusSN(INumberEvents_KeyStatusSNEventHandler h) {
      lock(this) {
        if ((m_ConnectionPoint == null)) {
          this.Init();
        }
        INumberEvents_SinkHelper sinkHelper = new INumberEvents_SinkHelper();
        int cookie = 0;
        m_ConnectionPoint.Advise(sinkHelper, out cookie);
        sinkHelper.m_dwCookie = cookie;
        sinkHelper.m_KeyStatusSNDelegate = h;
        m_aEventSinkHelpers.Add(sinkHelper);
      }
    }
    
    /// <summary>
    /// Releases the shared connection point once neither kind of helper remains.
    /// </summary>
    public void remove_KeyStatusSN(INumberEvents_KeyStatusSNEventHandler h) {
      lock(this) {
        if ((m_aEventSinkHelpers == null)) {
          return;
        }
        for (int i = 0; (i < m_aEventSinkHelpers.Count); i = (i + 1)) {
          INumberEvents_SinkHelper sinkHelper = ((INumberEvents_SinkHelper)(m_aEventSinkHelpers[i]));
          if ((sinkHelper.m_KeyStatusSNDelegate != null)) {
            if (sinkHelper.m_KeyStatusSNDelegate.Equals(h)) {
              m_aEventSinkHelpers.RemoveAt(i);
              m_ConnectionPoint.Unadvise(sinkHelper.m_dwCookie);
              if ((m_aEventSinkHelpers.Count == 0)) {
                Marshal.ReleaseComObject(m_ConnectionPoint);
                m_ConnectionPoint = null;
                m_aEventSinkHelpers = null;
              }
              break;
            }
          }
        }
      }
    }
    
    public INumberEvents_EventProvider(object container) {
      m_ConnectionPointContainer = ((IConnectionPointContainer)(container));
    }
    
    public void Dispose() {
      this.Finalize();
      System.GC.SuppressFinalize(this);
    }
  }
  
  /// <summary>
  /// Sink whose KeyStatus callback carries an int Index; the DataDownload callback matches the
  /// other sinks.
  /// </summary>
  [TypeLibType(TypeLibTypeFlags.FHidden)]
  [ClassInterface(ClassInterfaceType.None)]
  public sealed class IBatchScoreEvents_SinkHelper : IBatchScoreEvents {
    
    public IBatchScoreEvents_KeyStatusEventHandler m_KeyStatusDelegate;
    
    public IBatchScoreEvents_DataDownloadEventHandler m_DataDownloadDelegate;
    
    public int m_dwCookie;
    
    /// <summary>
    /// Forwards all four arguments unchanged; no-op without a handler.
    /// </summary>
    public void KeyStatus(string sequence, int status, int Index, string message) {
      if ((m_KeyStatusDelegate != null)) {
        m_KeyStatusDelegate(sequence, status, Index, message);
      }
    }
    
    public void DataDownload(int downloaded, int total, string message) {
      if ((m_DataDownloadDelegate != null)) {
        m_DataDownloadDelegate(downloaded, total, message);
      }
    }
    
    internal IBatchScoreEvents_SinkHelper() {
      m_dwCookie = 0;
      m_KeyStatusDelegate = null;
      m_DataDownloadDelegate = null;
    }
  }
  
  internal sealed partial class IBatchScoreEvents_EventProvider : IBatchScoreEvents_Event, System.IDisposable {
    
    private IConnectionPointContainer m_ConnectionPointContainer;
    
    private System.Collections.ArrayList m_aEventSinkHelpers;
    
    private IConnectionPoint m_ConnectionPoint;
    
    /// <summary>
    /// Looks up this interface's connection point by its own id.
    /// </summary>
    private void Init() {
      IConnectionPoint tmp = default(IConnectionPoint);
      Guid tmp2 = new Guid(new byte[] {
              45,
              164,
              130,
              156,
              197,
              39,
              13,
              76,
              171,
              217,
              76,
              28,
              109,
              233,
              132,
              0});
      m_ConnectionPointContainer.FindConnectionPoint(ref tmp2, out tmp);
      m_ConnectionPoint = tmp;
      m_aEventSinkHelpers = new System.Collections.ArrayList();
    }
    
    /// <summary>
    /// Each call advises a separate helper, even for a handler already added.
    /// </summary>
    public void add_KeyStatus(IBatchScoreEvents_KeyStatusEventHandler h) {
      lock(this) {
        if ((m_ConnectionPoint == null)) {
          this.Init();
        }
        IBatchScoreEvents_SinkHelper sinkHelper = new IBatchScoreEvents_SinkHelper();
        int cookie = 0;
        m_ConnectionPoint.Advise(sinkHelper, out cookie);
        sinkHelper.m_dwCookie = cookie;
        sinkHelper.m_KeyStatusDelegate = h;
        m_aEventSinkHelpers.Add(sinkHelper);
      }
    }
    
    /// <summary>
    /// Removes one KeyStatus subscription equal to h; a missing handler is ignored.
    /// </summary>
    public void remove_KeyStatus(IBatchScoreEvents_KeyStatusEventHandler h) {
      lock(this) {
        if ((m_aEventSinkHelpers == null)) {
          return;
        }
        for (int i = 0; (i < m_aEventSinkHelpers.Count); i = (i + 1)) {
          IBatchScoreEvents_SinkHelper sinkHelper = ((IBatchScoreEvents_SinkHelper)(m_aEventSinkHelpers[i]));
          if ((sinkHelper.m_KeyStatusDelegate != null)) {
            if (sinkHelper.m_KeyStatusDelegate.Equals(h)) {
              m_aEventSinkHelpers.RemoveAt(i);
              m_ConnectionPoint.Unadvise(sinkHelper.m_dwCookie);
              if ((m_aEventSinkHelpers.Count == 0)) {
                Marshal.ReleaseComObject(m_ConnectionPoint);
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
    /// DataDownload subscriptions share the connection point with KeyStatus ones.
    /// </summary>
    public void add_DataDownload(IBatchScoreEvents_DataDownloadEventHandler h) {
      lock(this) {
        if ((m_ConnectionPoint == null)) {
          this.Init();
        }
        IBatchScoreEvents_SinkHelper sinkHelper = new IBatchScoreEvents_SinkHelper();
        int cookie = 0;
        m_ConnectionPoint.Advise(sinkHelper, out cookie);
        sinkHelper.m_dwCookie = cookie;
        sinkHelper.m_DataDownloadDelegate = h;
        m_aEventSinkHelpers.Add(sinkHelper);
      }
    }
    
    /// <summary>
    /// When this removes the last helper of either kind, the connection point is released and both
    /// fields reset.
    /// </summary>
    public void remove_DataDownload(IBatchScoreEvents_DataDownloadEventHandler h) {
      lock(this) {
        if ((m_aEventSinkHelpers == null)) {
          return;
        }
        for (int i = 0; (i < m_aEventSinkHelpers.Count); i = (i + 1)) {
          IBatchScoreEvents_SinkHelper sinkHelper = ((IBatchScoreEvents_SinkHelper)(m_aEventSinkHelpers[i]));
          if ((sinkHelper.m_DataDownloadDelegate != null)) {
            if (sinkHelper.m_DataDownloadDelegate.Equals(h)) {
              m_aEventSinkHelpers.RemoveAt(i);
              m_ConnectionPoint.Unadvise(sinkHelper.m_dwCookie);
              if ((m_aEventSinkHelpers.Count == 0)) {
                Marshal.ReleaseComObject(m_ConnectionPoint);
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
    /// Stores the container without any COM call.
    /// </summary>
    public IBatchScoreEvents_EventProvider(object container) {
      m_ConnectionPointContainer = ((IConnectionPointContainer)(container));
    }
    
    /// <summary>
    /// Runs Finalize now and stops the garbage collector from running it again.
    /// </summary>
    public void Dispose() {
      this.Finalize();
      System.GC.SuppressFinalize(this);
    }
  }
}
