/*
 * Exposes the events of a COM source as ordinary .NET events through the connection-point
 * protocol. IBaseManageEvents_EventProvider wraps the source's IConnectionPointContainer and looks
 * up one connection point on the first subscription. Each add then creates a new
 * IBaseManageEvents_SinkHelper, advises it on that point, records the returned cookie and stores
 * the handler in one of the helper's delegate fields. Each remove searches the shared helper list
 * for the matching delegate and unadvises that helper by its cookie. Once the last subscription of
 * any event is gone, the connection point is released, so a later add looks it up again;
 * IHomeworkEvents_SinkHelper is a sink that forwards two incoming calls to optional delegates.
 */
using System;
using System.Collections;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Runtime.InteropServices.ComTypes;
namespace TorteNix
{
	internal sealed partial class IBaseManageEvents_EventProvider : IBaseManageEvents_Event, IDisposable
	{
		/// <summary>
		/// The source object, cast once in the constructor and kept for the provider's whole
		/// lifetime, so Init can look up the connection point again after it has been released.
		/// </summary>
		private IConnectionPointContainer m_ConnectionPointContainer;
		/// <summary>
		/// Holds one sink helper per subscription and is shared by all fourteen events; each add
		/// sets just one delegate field on its helper. It is null before the first add and again
		/// after the last remove.
		/// </summary>
		private ArrayList m_aEventSinkHelpers;
		/// <summary>
		/// Connection point for the event interface. Null means it has not been looked up yet or
		/// has already been released, and every add accessor tests this to decide whether to call
		/// Init.
		/// </summary>
		private IConnectionPoint m_ConnectionPoint;
		/// <summary>
		/// Looks up the connection point for the interface id built below and starts an empty
		/// helper list. It is called only from add accessors, under the lock, and only while
		/// m_ConnectionPoint is null.
		/// </summary>
		private void Init()
		{
			IConnectionPoint connectionPoint = null;
			// Interface id of the outgoing event interface, built from a 16-byte array in the byte
			// order that Guid's byte-array constructor expects.
			Guid riid = new Guid(new byte[]
			{
				60,
				72,
				66,
				195,
				223,
				182,
				130,
				78,
				168,
				232,
				226,
				21,
				103,
				196,
				60,
				213
			});
			// If the container has no matching point, the interop call raises an exception before
			// either field below is assigned, so the provider stays uninitialised and a later add
			// retries the lookup.
			this.m_ConnectionPointContainer.FindConnectionPoint(ref riid, out connectionPoint);
			this.m_ConnectionPoint = connectionPoint;
			// A fresh list replaces any previous one. After the last remove the old list was set
			// to null, so re-initialisation always starts with no helpers.
			this.m_aEventSinkHelpers = new ArrayList();
		}
		/// <summary>
		/// Every event below follows this same pattern and differs only in the helper delegate
		/// field that it sets and compares.
		/// </summary>
		public event IBaseManageEvents_BasicFeatureEventHandler BasicFeature
		{
			add
			{
				object obj = this;
				// All add and remove accessors lock this same instance, so connection-point
				// lookup, Advise, Unadvise and list updates are serialized across every event.
				lock (obj)
				{
					// Lazy setup: the first subscription, or the first one after everything was
					// unsubscribed, triggers the connection-point lookup.
					if (this.m_ConnectionPoint == null)
					{
						this.Init();
					}
					// Each subscription gets its own helper, even for a handler that was added
					// before, so adding one delegate twice yields two advised sinks and two list
					// entries.
					IBaseManageEvents_SinkHelper iBaseManageEvents_SinkHelper = new IBaseManageEvents_SinkHelper();
					int dwCookie = 0;
					// Advise hands the helper to the COM source, which then calls it for outgoing
					// events. The returned cookie identifies this particular connection and is the
					// key that Unadvise takes.
					this.m_ConnectionPoint.Advise(iBaseManageEvents_SinkHelper, out dwCookie);
					// The cookie is stored on the helper so remove can unadvise exactly this sink
					// and no other.
					iBaseManageEvents_SinkHelper.m_dwCookie = dwCookie;
					// This field is what ties the helper to BasicFeature; remove finds the helper
					// again by comparing it.
					iBaseManageEvents_SinkHelper.m_BasicFeatureDelegate = value;
					// The helper is recorded only after Advise returns; if Advise throws, the list
					// stays unchanged.
					this.m_aEventSinkHelpers.Add(iBaseManageEvents_SinkHelper);
				}
			}
			remove
			{
				object obj = this;
				lock (obj)
				{
					// A null list means no subscription exists at all, either never initialised or
					// already torn down, so remove does nothing.
					if (this.m_aEventSinkHelpers != null)
					{
						// Captured before any removal, so it counts the entry that may be removed
						// below.
						int count = this.m_aEventSinkHelpers.Count;
						int num = 0;
						if (0 < count)
						{
							while (true)
							{
								IBaseManageEvents_SinkHelper iBaseManageEvents_SinkHelper = (IBaseManageEvents_SinkHelper)this.m_aEventSinkHelpers[num];
								// Linear search for the first helper whose BasicFeature delegate
								// equals the handler by delegate equality (same target and
								// method). Helpers added for other events have this field null and
								// are skipped.
								if (iBaseManageEvents_SinkHelper.m_BasicFeatureDelegate != null && iBaseManageEvents_SinkHelper.m_BasicFeatureDelegate.Equals(value))
								{
									// Only the first match is removed; a handler added twice needs
									// two removes.
									this.m_aEventSinkHelpers.RemoveAt(num);
									// Unadvise uses the cookie saved at add time and runs after
									// RemoveAt, so the list no longer references the helper when
									// the source is told to stop calling it.
									this.m_ConnectionPoint.Unadvise(iBaseManageEvents_SinkHelper.m_dwCookie);
									// count is the size before RemoveAt, so count <= 1 means the
									// list is now empty. Example: with helpers for BasicFeature
									// and BaseConfig, count is 2 and the point is kept; removing
									// the remaining one later sees count 1 and tears down.
									if (count <= 1)
									{
										// Releases the runtime callable wrapper for the connection
										// point and clears both fields, so the next add calls Init
										// and looks the point up again.
										Marshal.ReleaseComObject(this.m_ConnectionPoint);
										this.m_ConnectionPoint = null;
										this.m_aEventSinkHelpers = null;
									}
									break;
								}
								// No match after checking every entry: removing a handler that was
								// never added is silently ignored.
								if (++num >= count)
								{
									break;
								}
							}
						}
					}
				}
			}
		}
		/// <summary>
		/// Same lazy-init, advise and remove flow as BasicFeature, keyed on m_BaseConfigDelegate.
		/// </summary>
		public event IBaseManageEvents_BaseConfigEventHandler BaseConfig
		{
			add
			{
				object obj = this;
				lock (obj)
				{
					if (this.m_ConnectionPoint == null)
					{
						this.Init();
					}
					IBaseManageEvents_SinkHelper iBaseManageEvents_SinkHelper = new IBaseManageEvents_SinkHelper();
					int dwCookie = 0;
					this.m_ConnectionPoint.Advise(iBaseManageEvents_SinkHelper, out dwCookie);
					iBaseManageEvents_SinkHelper.m_dwCookie = dwCookie;
					// BaseConfig subscriptions are told apart from all others in the shared list
					// only by this field.
					iBaseManageEvents_SinkHelper.m_BaseConfigDelegate = value;
					this.m_aEventSinkHelpers.Add(iBaseManageEvents_SinkHelper);
				}
			}
			remove
			{
				object obj = this;
				lock (obj)
				{
					if (this.m_aEventSinkHelpers != null)
					{
						int count = this.m_aEventSinkHelpers.Count;
						int num = 0;
						if (0 < count)
						{
							while (true)
							{
								IBaseManageEvents_SinkHelper iBaseManageEvents_SinkHelper = (IBaseManageEvents_SinkHelper)this.m_aEventSinkHelpers[num];
								if (iBaseManageEvents_SinkHelper.m_BaseConfigDelegate != null && iBaseManageEvents_SinkHelper.m_BaseConfigDelegate.Equals(value))
								{
									this.m_aEventSinkHelpers.RemoveAt(num);
									this.m_ConnectionPoint.Unadvise(iBaseManageEvents_SinkHelper.m_dwCookie);
									// This teardown ends the connection for every event, because
									// the shared list is empty at this point, not only of
									// BaseConfig handlers.
									if (count <= 1)
									{
										Marshal.ReleaseComObject(this.m_ConnectionPoint);
										this.m_ConnectionPoint = null;
										this.m_aEventSinkHelpers = null;
									}
									break;
								}
								if (++num >= count)
								{
									break;
								}
							}
						}
					}
				}
			}
		}
		/// <summary>
		/// BaseModelInfo subscriptions share the connection point and the helper list with all the
		/// other events.
		/// </summary>
		public event IBaseManageEvents_BaseModelInfoEventHandler BaseModelInfo
		{
			add
			{
				object obj = this;
				lock (obj)
				{
					if (this.m_ConnectionPoint == null)
					{
						this.Init();
					}
					IBaseManageEvents_SinkHelper iBaseManageEvents_SinkHelper = new IBaseManageEvents_SinkHelper();
					int dwCookie = 0;
					// One Advise per added handler: the COM source calls each helper separately,
					// and each helper is tied to the single delegate stored on it here.
					this.m_ConnectionPoint.Advise(iBaseManageEvents_SinkHelper, out dwCookie);
					iBaseManageEvents_SinkHelper.m_dwCookie = dwCookie;
					iBaseManageEvents_SinkHelper.m_BaseModelInfoDelegate = value;
					this.m_aEventSinkHelpers.Add(iBaseManageEvents_SinkHelper);
				}
			}
			remove
			{
				object obj = this;
				lock (obj)
				{
					if (this.m_aEventSinkHelpers != null)
					{
						int count = this.m_aEventSinkHelpers.Count;
						int num = 0;
						if (0 < count)
						{
							while (true)
							{
								IBaseManageEvents_SinkHelper iBaseManageEvents_SinkHelper = (IBaseManageEvents_SinkHelper)this.m_aEventSinkHelpers[num];
								// The short-circuit && skips Equals on helpers whose BaseModelInfo
								// field is null.
								if (iBaseManageEvents_SinkHelper.m_BaseModelInfoDelegate != null && iBaseManageEvents_SinkHelper.m_BaseModelInfoDelegate.Equals(value))
								{
									this.m_aEventSinkHelpers.RemoveAt(num);
									this.m_ConnectionPoint.Unadvise(iBaseManageEvents_SinkHelper.m_dwCookie);
									if (count <= 1)
									{
										Marshal.ReleaseComObject(this.m_ConnectionPoint);
										this.m_ConnectionPoint = null;
										this.m_aEventSinkHelpers = null;
									}
									break;
								}
								if (++num >= count)
								{
									break;
								}
							}
						}
					}
				}
			}
		}
		/// <summary>
		/// BaseSoftDog follows the shared pattern; its handler is kept in m_BaseSoftDogDelegate.
		/// </summary>
		public event IBaseManageEvents_BaseSoftDogEventHandler BaseSoftDog
		{
			add
			{
				object obj = this;
				lock (obj)
				{
					if (this.m_ConnectionPoint == null)
					{
						this.Init();
					}
					IBaseManageEvents_SinkHelper iBaseManageEvents_SinkHelper = new IBaseManageEvents_SinkHelper();
					int dwCookie = 0;
					this.m_ConnectionPoint.Advise(iBaseManageEvents_SinkHelper, out dwCookie);
					iBaseManageEvents_SinkHelper.m_dwCookie = dwCookie;
					iBaseManageEvents_SinkHelper.m_BaseSoftDogDelegate = value;
					this.m_aEventSinkHelpers.Add(iBaseManageEvents_SinkHelper);
				}
			}
			remove
			{
				object obj = this;
				lock (obj)
				{
					if (this.m_aEventSinkHelpers != null)
					{
						int count = this.m_aEventSinkHelpers.Count;
						int num = 0;
						if (0 < count)
						{
							while (true)
							{
								IBaseManageEvents_SinkHelper iBaseManageEvents_SinkHelper = (IBaseManageEvents_SinkHelper)this.m_aEventSinkHelpers[num];
								// Removing with a null handler matches nothing here, because the
								// first test requires a non-null stored delegate.
								if (iBaseManageEvents_SinkHelper.m_BaseSoftDogDelegate != null && iBaseManageEvents_SinkHelper.m_BaseSoftDogDelegate.Equals(value))
								{
									this.m_aEventSinkHelpers.RemoveAt(num);
									this.m_ConnectionPoint.Unadvise(iBaseManageEvents_SinkHelper.m_dwCookie);
									if (count <= 1)
									{
										Marshal.ReleaseComObject(this.m_ConnectionPoint);
										this.m_ConnectionPoint = null;
										this.m_aEventSinkHelpers = null;
									}
									break;
								}
								if (++num >= count)
								{
									break;
								}
							}
						}
					}
				}
			}
		}
		/// <summary>
		/// MatchStatus follows the same flow, keyed on m_MatchStatusDelegate.
		/// </summary>
		public event IBaseManageEvents_MatchStatusEventHandler MatchStatus
		{
			add
			{
				object obj = this;
				lock (obj)
				{
					if (this.m_ConnectionPoint == null)
					{
						// Init runs inside the lock, so two threads subscribing at once cannot
						// both perform the lookup and overwrite each other's list.
						this.Init();
					}
					IBaseManageEvents_SinkHelper iBaseManageEvents_SinkHelper = new IBaseManageEvents_SinkHelper();
					int dwCookie = 0;
					this.m_ConnectionPoint.Advise(iBaseManageEvents_SinkHelper, out dwCookie);
					iBaseManageEvents_SinkHelper.m_dwCookie = dwCookie;
					iBaseManageEvents_SinkHelper.m_MatchStatusDelegate = value;
					this.m_aEventSinkHelpers.Add(iBaseManageEvents_SinkHelper);
				}
			}
			remove
			{
				object obj = this;
				lock (obj)
				{
					if (this.m_aEventSinkHelpers != null)
					{
						int count = this.m_aEventSinkHelpers.Count;
						int num = 0;
						if (0 < count)
						{
							while (true)
							{
								IBaseManageEvents_SinkHelper iBaseManageEvents_SinkHelper = (IBaseManageEvents_SinkHelper)this.m_aEventSinkHelpers[num];
								if (iBaseManageEvents_SinkHelper.m_MatchStatusDelegate != null && iBaseManageEvents_SinkHelper.m_MatchStatusDelegate.Equals(value))
								{
									this.m_aEventSinkHelpers.RemoveAt(num);
									this.m_ConnectionPoint.Unadvise(iBaseManageEvents_SinkHelper.m_dwCookie);
									if (count <= 1)
									{
										Marshal.ReleaseComObject(this.m_ConnectionPoint);
										this.m_ConnectionPoint = null;
										this.m_aEventSinkHelpers = null;
									}
									break;
								}
								if (++num >= count)
								{
									break;
								}
							}
						}
					}
				}
			}
		}
		/// <summary>
		/// ChannelEvaluate follows the same flow, keyed on m_ChannelEvaluateDelegate.
		/// </summary>
		public event IBaseManageEvents_ChannelEvaluateEventHandler ChannelEvaluate
		{
			add
			{
				object obj = this;
				lock (obj)
				{
					if (this.m_ConnectionPoint == null)
					{
						this.Init();
					}
					IBaseManageEvents_SinkHelper iBaseManageEvents_SinkHelper = new IBaseManageEvents_SinkHelper();
					int dwCookie = 0;
					this.m_ConnectionPoint.Advise(iBaseManageEvents_SinkHelper, out dwCookie);
					iBaseManageEvents_SinkHelper.m_dwCookie = dwCookie;
					iBaseManageEvents_SinkHelper.m_ChannelEvaluateDelegate = value;
					this.m_aEventSinkHelpers.Add(iBaseManageEvents_SinkHelper);
				}
			}
			remove
			{
				object obj = this;
				lock (obj)
				{
					if (this.m_aEventSinkHelpers != null)
					{
						int count = this.m_aEventSinkHelpers.Count;
						int num = 0;
						if (0 < count)
						{
							while (true)
							{
								IBaseManageEvents_SinkHelper iBaseManageEvents_SinkHelper = (IBaseManageEvents_SinkHelper)this.m_aEventSinkHelpers[num];
								// Example: with three helpers where the ChannelEvaluate one sits
								// at index 2, the loop checks indexes 0 and 1, matches at 2, and
								// because count is 3 the connection point is kept.
								if (iBaseManageEvents_SinkHelper.m_ChannelEvaluateDelegate != null && iBaseManageEvents_SinkHelper.m_ChannelEvaluateDelegate.Equals(value))
								{
									this.m_aEventSinkHelpers.RemoveAt(num);
									this.m_ConnectionPoint.Unadvise(iBaseManageEvents_SinkHelper.m_dwCookie);
									if (count <= 1)
									{
										Marshal.ReleaseComObject(this.m_ConnectionPoint);
										this.m_ConnectionPoint = null;
										this.m_aEventSinkHelpers = null;
									}
									break;
								}
								if (++num >= count)
								{
									break;
								}
							}
						}
					}
				}
			}
		}
		/// <summary>
		/// BaseIPAddress follows the same flow, keyed on m_BaseIPAddressDelegate.
		/// </summary>
		public event IBaseManageEvents_BaseIPAddressEventHandler BaseIPAddress
		{
			add
			{
				object obj = this;
				lock (obj)
				{
					if (this.m_ConnectionPoint == null)
					{
						this.Init();
					}
					IBaseManageEvents_SinkHelper iBaseManageEvents_SinkHelper = new IBaseManageEvents_SinkHelper();
					int dwCookie = 0;
					this.m_ConnectionPoint.Advise(iBaseManageEvents_SinkHelper, out dwCookie);
					iBaseManageEvents_SinkHelper.m_dwCookie = dwCookie;
					// Set after Advise and the cookie, under the same lock that remove takes, so
					// remove never sees a half-filled helper.
					iBaseManageEvents_SinkHelper.m_BaseIPAddressDelegate = value;
					this.m_aEventSinkHelpers.Add(iBaseManageEvents_SinkHelper);
				}
			}
			remove
			{
				object obj = this;
				lock (obj)
				{
					if (this.m_aEventSinkHelpers != null)
					{
						int count = this.m_aEventSinkHelpers.Count;
						int num = 0;
						if (0 < count)
						{
							while (true)
							{
								IBaseManageEvents_SinkHelper iBaseManageEvents_SinkHelper = (IBaseManageEvents_SinkHelper)this.m_aEventSinkHelpers[num];
								if (iBaseManageEvents_SinkHelper.m_BaseIPAddressDelegate != null && iBaseManageEvents_SinkHelper.m_BaseIPAddressDelegate.Equals(value))
								{
									this.m_aEventSinkHelpers.RemoveAt(num);
									this.m_ConnectionPoint.Unadvise(iBaseManageEvents_SinkHelper.m_dwCookie);
									if (count <= 1)
									{
										Marshal.ReleaseComObject(this.m_ConnectionPoint);
										this.m_ConnectionPoint = null;
										this.m_aEventSinkHelpers = null;
									}
									break;
								}
								if (++num >= count)
								{
									break;
								}
							}
						}
					}
				}
			}
		}
		/// <summary>
		/// BaseMACAddress follows the same flow, keyed on m_BaseMACAddressDelegate.
		/// </summary>
		public event IBaseManageEvents_BaseMACAddressEventHandler BaseMACAddress
		{
			add
			{
				object obj = this;
				lock (obj)
				{
					if (this.m_ConnectionPoint == null)
					{
						this.Init();
					}
					IBaseManageEvents_SinkHelper iBaseManageEvents_SinkHelper = new IBaseManageEvents_SinkHelper();
					int dwCookie = 0;
					this.m_ConnectionPoint.Advise(iBaseManageEvents_SinkHelper, out dwCookie);
					iBaseManageEvents_SinkHelper.m_dwCookie = dwCookie;
					iBaseManageEvents_SinkHelper.m_BaseMACAddressDelegate = value;
					this.m_aEventSinkHelpers.Add(iBaseManageEvents_SinkHelper);
				}
			}
			remove
			{
				object obj = this;
				lock (obj)
				{
					if (this.m_aEventSinkHelpers != null)
					{
						// Zero entries cannot occur here, because the last removal sets the list
						// to null; the 0 < count test still guards the first index access.
						int count = this.m_aEventSinkHelpers.Count;
						int num = 0;
						if (0 < count)
						{
							while (true)
							{
								IBaseManageEvents_SinkHelper iBaseManageEvents_SinkHelper = (IBaseManageEvents_SinkHelper)this.m_aEventSinkHelpers[num];
								if (iBaseManageEvents_SinkHelper.m_BaseMACAddressDelegate != null && iBaseManageEvents_SinkHelper.m_BaseMACAddressDelegate.Equals(value))
								{
									this.m_aEventSinkHelpers.RemoveAt(num);
									this.m_ConnectionPoint.Unadvise(iBaseManageEvents_SinkHelper.m_dwCookie);
									if (count <= 1)
									{
										Marshal.ReleaseComObject(this.m_ConnectionPoint);
										this.m_ConnectionPoint = null;
										this.m_aEventSinkHelpers = null;
									}
									break;
								}
								if (++num >= count)
								{
									break;
								}
							}
						}
					}
				}
			}
		}
		/// <summary>
		/// BaseMatchCode follows the same flow, keyed on m_BaseMatchCodeDelegate.
		/// </summary>
		public event IBaseManageEvents_BaseMatchCodeEventHandler BaseMatchCode
		{
			add
			{
				object obj = this;
				lock (obj)
				{
					if (this.m_ConnectionPoint == null)
					{
						this.Init();
					}
					IBaseManageEvents_SinkHelper iBaseManageEvents_SinkHelper = new IBaseManageEvents_SinkHelper();
					int dwCookie = 0;
					this.m_ConnectionPoint.Advise(iBaseManageEvents_SinkHelper, out dwCookie);
					iBaseManageEvents_SinkHelper.m_dwCookie = dwCookie;
					iBaseManageEvents_SinkHelper.m_BaseMatchCodeDelegate = value;
					this.m_aEventSinkHelpers.Add(iBaseManageEvents_SinkHelper);
				}
			}
			remove
			{
				object obj = this;
				lock (obj)
				{
					if (this.m_aEventSinkHelpers != null)
					{
						int count = this.m_aEventSinkHelpers.Count;
						int num = 0;
						if (0 < count)
						{
							while (true)
							{
								IBaseManageEvents_SinkHelper iBaseManageEvents_SinkHelper = (IBaseManageEvents_SinkHelper)this.m_aEventSinkHelpers[num];
								if (iBaseManageEvents_SinkHelper.m_BaseMatchCodeDelegate != null && iBaseManageEvents_SinkHelper.m_BaseMatchCodeDelegate.Equals(value))
								{
									this.m_aEventSinkHelpers.RemoveAt(num);
									this.m_ConnectionPoint.Unadvise(iBaseManageEvents_SinkHelper.m_dwCookie);
									if (count <= 1)
									{
										Marshal.ReleaseComObject(this.m_ConnectionPoint);
										this.m_ConnectionPoint = null;
										this.m_aEventSinkHelpers = null;
									}
									break;
								}
								if (++num >= count)
								{
									break;
								}
							}
						}
					}
				}
			}
		}
		/// <summary>
		/// BaseAddConfig follows the same flow, keyed on m_BaseAddConfigDelegate.
		/// </summary>
		public event IBaseManageEvents_BaseAddConfigEventHandler BaseAddConfig
		{
			add
			{
				object obj = this;
				lock (obj)
				{
					if (this.m_ConnectionPoint == null)
					{
						this.Init();
					}
					IBaseManageEvents_SinkHelper iBaseManageEvents_SinkHelper = new IBaseManageEvents_SinkHelper();
					int dwCookie = 0;
					this.m_ConnectionPoint.Advise(iBaseManageEvents_SinkHelper, out dwCookie);
					iBaseManageEvents_SinkHelper.m_dwCookie = dwCookie;
					iBaseManageEvents_SinkHelper.m_BaseAddConfigDelegate = value;
					this.m_aEventSinkHelpers.Add(iBaseManageEvents_SinkHelper);
				}
			}
			remove
			{
				object obj = this;
				lock (obj)
				{
					if (this.m_aEventSinkHelpers != null)
					{
						int count = this.m_aEventSinkHelpers.Count;
						int num = 0;
						if (0 < count)
						{
							while (true)
							{
								IBaseManageEvents_SinkHelper iBaseManageEvents_SinkHelper = (IBaseManageEvents_SinkHelper)this.m_aEventSinkHelpers[num];
								if (iBaseManageEvents_SinkHelper.m_BaseAddConfigDelegate != null && iBaseManageEvents_SinkHelper.m_BaseAddConfigDelegate.Equals(value))
								{
									this.m_aEventSinkHelpers.RemoveAt(num);
									this.m_ConnectionPoint.Unadvise(iBaseManageEvents_SinkHelper.m_dwCookie);
									if (count <= 1)
									{
										Marshal.ReleaseComObject(this.m_ConnectionPoint);
										this.m_ConnectionPoint = null;
										this.m_aEventSinkHelpers = null;
									}
									break;
								}
								if (++num >= count)
								{
									break;
								}
							}
						}
					}
				}
			}
		}
		/// <summary>
		/// BaseMultichannel follows the same flow, keyed on m_BaseMultichannelDelegate.
		/// </summary>
		public event IBaseManageEvents_BaseMultichannelEventHandler BaseMultichannel
		{
			add
			{
				object obj = this;
				lock (obj)
				{
					if (this.m_ConnectionPoint == null)
					{
						this.Init();
					}
					IBaseManageEvents_SinkHelper iBaseManageEvents_SinkHelper = new IBaseManageEvents_SinkHelper();
					int dwCookie = 0;
					this.m_ConnectionPoint.Advise(iBaseManageEvents_SinkHelper, out dwCookie);
					iBaseManageEvents_SinkHelper.m_dwCookie = dwCookie;
					iBaseManageEvents_SinkHelper.m_BaseMultichannelDelegate = value;
					this.m_aEventSinkHelpers.Add(iBaseManageEvents_SinkHelper);
				}
			}
			remove
			{
				object obj = this;
				lock (obj)
				{
					if (this.m_aEventSinkHelpers != null)
					{
						int count = this.m_aEventSinkHelpers.Count;
						int num = 0;
						if (0 < count)
						{
							while (true)
							{
								IBaseManageEvents_SinkHelper iBaseManageEvents_SinkHelper = (IBaseManageEvents_SinkHelper)this.m_aEventSinkHelpers[num];
								if (iBaseManageEvents_SinkHelper.m_BaseMultichannelDelegate != null && iBaseManageEvents_SinkHelper.m_BaseMultichannelDelegate.Equals(value))
								{
									this.m_aEventSinkHelpers.RemoveAt(num);
									this.m_ConnectionPoint.Unadvise(iBaseManageEvents_SinkHelper.m_dwCookie);
									if (count <= 1)
									{
										Marshal.ReleaseComObject(this.m_ConnectionPoint);
										this.m_ConnectionPoint = null;
										this.m_aEventSinkHelpers = null;
									}
									break;
								}
								if (++num >= count)
								{
									break;
								}
							}
						}
					}
				}
			}
		}
		/// <summary>
		/// BaseEnabledMobileBase follows the same flow, keyed on m_BaseEnabledMobileBaseDelegate.
		/// </summary>
		public event IBaseManageEvents_BaseEnabledMobileBaseEventHandler BaseEnabledMobileBase
		{
			add
			{
				object obj = this;
				lock (obj)
				{
					if (this.m_ConnectionPoint == null)
					{
						this.Init();
					}
					IBaseManageEvents_SinkHelper iBaseManageEvents_SinkHelper = new IBaseManageEvents_SinkHelper();
					int dwCookie = 0;
					this.m_ConnectionPoint.Advise(iBaseManageEvents_SinkHelper, out dwCookie);
					iBaseManageEvents_SinkHelper.m_dwCookie = dwCookie;
					iBaseManageEvents_SinkHelper.m_BaseEnabledMobileBaseDelegate = value;
					this.m_aEventSinkHelpers.Add(iBaseManageEvents_SinkHelper);
				}
			}
			remove
			{
				object obj = this;
				lock (obj)
				{
					if (this.m_aEventSinkHelpers != null)
					{
						int count = this.m_aEventSinkHelpers.Count;
						int num = 0;
						if (0 < count)
						{
							while (true)
							{
								IBaseManageEvents_SinkHelper iBaseManageEvents_SinkHelper = (IBaseManageEvents_SinkHelper)this.m_aEventSinkHelpers[num];
								if (iBaseManageEvents_SinkHelper.m_BaseEnabledMobileBaseDelegate != null && iBaseManageEvents_SinkHelper.m_BaseEnabledMobileBaseDelegate.Equals(value))
								{
									this.m_aEventSinkHelpers.RemoveAt(num);
									this.m_ConnectionPoint.Unadvise(iBaseManageEvents_SinkHelper.m_dwCookie);
									if (count <= 1)
									{
										Marshal.ReleaseComObject(this.m_ConnectionPoint);
										this.m_ConnectionPoint = null;
										this.m_aEventSinkHelpers = null;
									}
									break;
								}
								if (++num >= count)
								{
									break;
								}
							}
						}
					}
				}
			}
		}
		/// <summary>
		/// BaseSubnetMask follows the same flow, keyed on m_BaseSubnetMaskDelegate.
		/// </summary>
		public event IBaseManageEvents_BaseSubnetMaskEventHandler BaseSubnetMask
		{
			add
			{
				object obj = this;
				lock (obj)
				{
					if (this.m_ConnectionPoint == null)
					{
						this.Init();
					}
					IBaseManageEvents_SinkHelper iBaseManageEvents_SinkHelper = new IBaseManageEvents_SinkHelper();
					int dwCookie = 0;
					this.m_ConnectionPoint.Advise(iBaseManageEvents_SinkHelper, out dwCookie);
					iBaseManageEvents_SinkHelper.m_dwCookie = dwCookie;
					iBaseManageEvents_SinkHelper.m_BaseSubnetMaskDelegate = value;
					this.m_aEventSinkHelpers.Add(iBaseManageEvents_SinkHelper);
				}
			}
			remove
			{
				object obj = this;
				lock (obj)
				{
					if (this.m_aEventSinkHelpers != null)
					{
						int count = this.m_aEventSinkHelpers.Count;
						int num = 0;
						if (0 < count)
						{
							while (true)
							{
								IBaseManageEvents_SinkHelper iBaseManageEvents_SinkHelper = (IBaseManageEvents_SinkHelper)this.m_aEventSinkHelpers[num];
								if (iBaseManageEvents_SinkHelper.m_BaseSubnetMaskDelegate != null && iBaseManageEvents_SinkHelper.m_BaseSubnetMaskDelegate.Equals(value))
								{
									this.m_aEventSinkHelpers.RemoveAt(num);
									this.m_ConnectionPoint.Unadvise(iBaseManageEvents_SinkHelper.m_dwCookie);
									if (count <= 1)
									{
										Marshal.ReleaseComObject(this.m_ConnectionPoint);
										this.m_ConnectionPoint = null;
										this.m_aEventSinkHelpers = null;
									}
									break;
								}
								if (++num >= count)
								{
									break;
								}
							}
						}
					}
				}
			}
		}
		/// <summary>
		/// BaseGatewayAddress follows the same flow, keyed on m_BaseGatewayAddressDelegate.
		/// </summary>
		public event IBaseManageEvents_BaseGatewayAddressEventHandler BaseGatewayAddress
		{
			add
			{
				object obj = this;
				lock (obj)
				{
					if (this.m_ConnectionPoint == null)
					{
						this.Init();
					}
					IBaseManageEvents_SinkHelper iBaseManageEvents_SinkHelper = new IBaseManageEvents_SinkHelper();
					int dwCookie = 0;
					this.m_ConnectionPoint.Advise(iBaseManageEvents_SinkHelper, out dwCookie);
					iBaseManageEvents_SinkHelper.m_dwCookie = dwCookie;
					iBaseManageEvents_SinkHelper.m_BaseGatewayAddressDelegate = value;
					this.m_aEventSinkHelpers.Add(iBaseManageEvents_SinkHelper);
				}
			}
			remove
			{
				object obj = this;
				lock (obj)
				{
					if (this.m_aEventSinkHelpers != null)
					{
						int count = this.m_aEventSinkHelpers.Count;
						int num = 0;
						if (0 < count)
						{
							while (true)
							{
								IBaseManageEvents_SinkHelper iBaseManageEvents_SinkHelper = (IBaseManageEvents_SinkHelper)this.m_aEventSinkHelpers[num];
								if (iBaseManageEvents_SinkHelper.m_BaseGatewayAddressDelegate != null && iBaseManageEvents_SinkHelper.m_BaseGatewayAddressDelegate.Equals(value))
								{
									this.m_aEventSinkHelpers.RemoveAt(num);
									this.m_ConnectionPoint.Unadvise(iBaseManageEvents_SinkHelper.m_dwCookie);
									if (count <= 1)
									{
										Marshal.ReleaseComObject(this.m_ConnectionPoint);
										this.m_ConnectionPoint = null;
										this.m_aEventSinkHelpers = null;
									}
									break;
								}
								if (++num >= count)
								{
									break;
								}
							}
						}
					}
				}
			}
		}
		/// <summary>
		/// The cast throws InvalidCastException if container does not implement
		/// IConnectionPointContainer. No connection point is looked up here; that waits for the
		/// first add.
		/// </summary>
		public IBaseManageEvents_EventProvider(object container)
		{
			this.m_ConnectionPointContainer = (IConnectionPointContainer)container;
		}
		/// <summary>
		/// Runs the instance's finalization logic and then keeps the garbage collector from running
		/// it again.
		/// </summary>
		public void Dispose()
		{
			// Finalize is looked up on System.Object as a non-public instance method and invoked
			// on this instance; since it is virtual, Invoke dispatches to the most derived
			// implementation.
			typeof(object).GetMethod("Finalize", BindingFlags.Instance | BindingFlags.NonPublic).Invoke(this, null);
			// Removes the instance from the finalization queue, so the finalization logic just
			// invoked is not run a second time by the collector.
			GC.SuppressFinalize(this);
		}
	}
	/// <summary>
	/// ClassInterfaceType.None keeps the runtime from generating a class interface, so COM sees
	/// this object only through IHomeworkEvents; FHidden marks the type as hidden in a type
	/// library.
	/// </summary>
	[System.Runtime.InteropServices.ClassInterface(ClassInterfaceType.None)]
	[System.Runtime.InteropServices.TypeLibType(TypeLibTypeFlags.FHidden)]
	public sealed class IHomeworkEvents_SinkHelper : IHomeworkEvents
	{
		/// <summary>
		/// Handler that HomeworkResult forwards to; while it is null, incoming calls are ignored.
		/// </summary>
		public IHomeworkEvents_HomeworkResultEventHandler m_HomeworkResultDelegate;
		public IHomeworkEvents_DataDownloadEventHandler m_DataDownloadDelegate;
		/// <summary>
		/// Connection cookie. It is zero until something stores the value returned by Advise, as
		/// the provider above does for its own helpers.
		/// </summary>
		public int m_dwCookie;
		/// <summary>
		/// Called by the COM source; it forwards all four arguments unchanged, passing ansObj
		/// through without inspecting it.
		/// </summary>
		public void HomeworkResult(int roomid, int memberid, string memberNumber, object ansObj)
		{
			if (this.m_HomeworkResultDelegate != null)
			{
				this.m_HomeworkResultDelegate(roomid, memberid, memberNumber, ansObj);
			}
		}
		/// <summary>
		/// Forwards to the DataDownload handler when one is set; with none set, the call returns
		/// without effect.
		/// </summary>
		public void DataDownload(int roomid, int memberid, string memberNumber)
		{
			if (this.m_DataDownloadDelegate != null)
			{
				this.m_DataDownloadDelegate(roomid, memberid, memberNumber);
			}
		}
		/// <summary>
		/// Internal, so only code in this assembly creates sinks. It starts with no cookie and no
		/// handlers, so calls that arrive before a handler is assigned do nothing.
		/// </summary>
		internal IHomeworkEvents_SinkHelper()
		{
			this.m_dwCookie = 0;
			this.m_HomeworkResultDelegate = null;
			this.m_DataDownloadDelegate = null;
		}
	}
}
