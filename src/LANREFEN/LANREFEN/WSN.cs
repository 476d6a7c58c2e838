/*
 * Declares the managed COM surface of a socket component. WSN joins the calls of IWsnControl with
 * the events of __WSN_Event, and WSNClass implements it with extern members that the runtime
 * dispatches to the component by DispId. Handlers added to __WSN_Event reach __WSN_EventProvider.
 * On the first add it finds the IWinsockEvents connection point, then advises one __WSN_SinkHelper
 * per handler and keeps its cookie. Removing a handler unadvises its sink, and the last removal or
 * Dispose releases the connection point. A lock on the provider guards the sink list and the
 * connection point.
 */
using System;
using System.Collections;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Runtime.InteropServices.ComTypes;

namespace LANREFEN
{
	/// <summary>
	/// The component's class interface: the calls of IWsnControl and the events of __WSN_Event.
	/// New on it creates WSNClass.
	/// </summary>
	[ComImport]
	[Guid("9F66A443-67C8-4616-BD5F-9DC153EDE327")]
	[CoClass(typeof(WSNClass))]
	public interface WSN : IWsnControl, __WSN_Event
	{
	}

	/// <summary>
	/// Managed view of IWinsockEvents. Handlers reach the component through __WSN_EventProvider,
	/// which advises one __WSN_SinkHelper per handler on the component's connection point.
	/// </summary>
	[ComEventInterface(typeof(IWinsockEvents), typeof(__WSN_EventProvider))]
	[TypeLibType(TypeLibTypeFlags.FHidden)]
	[ComVisible(false)]
	public interface __WSN_Event
	{
		/// <summary>
		/// Each event pairs with one delegate field on __WSN_SinkHelper, set by the provider's add
		/// accessor and matched by its remove accessor.
		/// </summary>
		event __WSN_ConnectionRequestEventHandler ConnectionRequest;
		event __WSN_ClientConnectedEventHandler ClientConnected;
		event __WSN_IncomingDataEventHandler IncomingData;
		event __WSN_ConnectionTerminatedEventHandler ConnectionTerminated;
	}

	public partial class WSNClass : WSN
	{
		/// <summary>
		/// The getter and setter carry the same DispId, so they reach the component as the get and
		/// put of one dispatch property.
		/// </summary>
		[DispId(0x40030008)]
		public virtual extern string LastErrorDesc
		{
			[DispId(0x40030008)]
			[MethodImpl(MethodImplOptions.InternalCall)]
			[return: MarshalAs(UnmanagedType.BStr)]
			get;
			[DispId(0x40030008)]
			[MethodImpl(MethodImplOptions.InternalCall)]
			[param: MarshalAs(UnmanagedType.BStr)]
			[param: In]
			set;
		}

		[DispId(0x40030009)]
		public virtual extern int TimeOut
		{
			[DispId(0x40030009)]
			[MethodImpl(MethodImplOptions.InternalCall)]
			get;
			[DispId(0x40030009)]
			[MethodImpl(MethodImplOptions.InternalCall)]
			[param: In]
			set;
		}

		/// <summary>
		/// Only a getter is declared, so this value can be read but not assigned.
		/// </summary>
		[DispId(0x68030008)]
		public virtual extern string LocalIP
		{
			[DispId(0x68030008)]
			[MethodImpl(MethodImplOptions.InternalCall)]
			[return: MarshalAs(UnmanagedType.BStr)]
			get;
		}

		[DispId(0x68030007)]
		public virtual extern string LocalHostName
		{
			[DispId(0x68030007)]
			[MethodImpl(MethodImplOptions.InternalCall)]
			[return: MarshalAs(UnmanagedType.BStr)]
			get;
		}

		[DispId(0x68030006)]
		public virtual extern WSNStatusConstants Status
		{
			[DispId(0x68030006)]
			[MethodImpl(MethodImplOptions.InternalCall)]
			get;
		}

		[DispId(0x68030005)]
		public virtual extern int WSStatus
		{
			[DispId(0x68030005)]
			[MethodImpl(MethodImplOptions.InternalCall)]
			get;
		}

		[DispId(0x40030018)]
		public virtual extern bool EnableBugfix
		{
			[DispId(0x40030018)]
			[MethodImpl(MethodImplOptions.InternalCall)]
			get;
			[DispId(0x40030018)]
			[MethodImpl(MethodImplOptions.InternalCall)]
			[param: In]
			set;
		}

		[DispId(0x68030013)]
		public virtual extern short WinsockMode
		{
			[DispId(0x68030013)]
			[MethodImpl(MethodImplOptions.InternalCall)]
			get;
			[DispId(0x68030013)]
			[MethodImpl(MethodImplOptions.InternalCall)]
			[param: In]
			set;
		}

		[DispId(0x40030021)]
		public virtual extern bool SimpleCommandMode
		{
			[DispId(0x40030021)]
			[MethodImpl(MethodImplOptions.InternalCall)]
			get;
			[DispId(0x40030021)]
			[MethodImpl(MethodImplOptions.InternalCall)]
			[param: In]
			set;
		}

		[DispId(0x68030014)]
		public virtual extern bool DebugLog
		{
			[DispId(0x68030014)]
			[MethodImpl(MethodImplOptions.InternalCall)]
			get;
			[DispId(0x68030014)]
			[MethodImpl(MethodImplOptions.InternalCall)]
			[param: In]
			set;
		}

		/// <summary>
		/// The extern events are bound through the ComEventInterface attribute on __WSN_Event,
		/// which names __WSN_EventProvider as the provider.
		/// </summary>
		public virtual extern event __WSN_ConnectionRequestEventHandler ConnectionRequest;
		public virtual extern event __WSN_ClientConnectedEventHandler ClientConnected;
		public virtual extern event __WSN_IncomingDataEventHandler IncomingData;
		public virtual extern event __WSN_ConnectionTerminatedEventHandler ConnectionTerminated;
	}

	/// <summary>
	/// Joins handlers of __WSN_Event to the component: each handler gets its own sink, advised on
	/// the IWinsockEvents connection point, and is unadvised when the handler is removed.
	/// </summary>
	internal sealed class __WSN_EventProvider : __WSN_Event, IDisposable
	{
		/// <summary>
		/// A weak reference lets the component be collected while the provider still exists.
		/// </summary>
		private WeakReference m_wkConnectionPointContainer;
		/// <summary>
		/// Holds the sinks currently advised. It is null before the first Advise and after the last
		/// Unadvise or Dispose.
		/// </summary>
		private ArrayList m_aEventSinkHelpers;
		/// <summary>
		/// Null means the connection point has not been looked up yet or has been released. Advise
		/// tests this field to decide whether to call Init.
		/// </summary>
		private IConnectionPoint m_ConnectionPoint;

		public __WSN_EventProvider(object pointContainer)
		{
			m_wkConnectionPointContainer = new WeakReference((IConnectionPointContainer)pointContainer, false);
		}

		private void Init()
		{
			IConnectionPoint ppCP;
			// Looks up the connection point by the IID of IWinsockEvents.
			Guid riid = typeof(IWinsockEvents).GUID;
			((IConnectionPointContainer)m_wkConnectionPointContainer.Target).FindConnectionPoint(ref riid, out ppCP);
			m_ConnectionPoint = ppCP;
			// A new list is made on every Init, so advising again after a full release starts with
			// no sinks.
			m_aEventSinkHelpers = new ArrayList();
		}

		private void Advise(Action<__WSN_SinkHelper> setDelegate)
		{
			// Add, remove and Dispose all lock the same object, so the list and the connection
			// point change together.
			lock (this)
			{
				if (m_ConnectionPoint == null)
				{
					Init();
				}
				__WSN_SinkHelper helper = new __WSN_SinkHelper();
				int cookie;
				// The cookie the component returns is stored on the helper, because Unadvise needs
				// it later.
				m_ConnectionPoint.Advise(helper, out cookie);
				helper.m_dwCookie = cookie;
				// Sets only the delegate field for the event being added, so each helper carries
				// one handler.
				setDelegate(helper);
				m_aEventSinkHelpers.Add(helper);
			}
		}

		/// <summary>
		/// Unadvises the first sink whose delegate is the one removed; the connection point is
		/// released with the last sink.
		/// </summary>
		private void Unadvise(Func<__WSN_SinkHelper, bool> holdsDelegate)
		{
			lock (this)
			{
				// With no sinks advised, removing a handler does nothing.
				if (m_aEventSinkHelpers == null)
				{
					return;
				}
				foreach (__WSN_SinkHelper helper in m_aEventSinkHelpers)
				{
					if (holdsDelegate(helper))
					{
						// The break right after Remove ends the loop, so the list is not
						// enumerated again after it changes.
						m_aEventSinkHelpers.Remove(helper);
						m_ConnectionPoint.Unadvise(helper.m_dwCookie);
						break;
					}
				}
				// For example, two handlers give two sinks. Removing both leaves Count at 0, which
				// releases the connection point, and the next add runs Init again.
				if (m_aEventSinkHelpers.Count == 0)
				{
					Marshal.ReleaseComObject(m_ConnectionPoint);
					m_ConnectionPoint = null;
					m_aEventSinkHelpers = null;
				}
			}
		}

		public event __WSN_ConnectionRequestEventHandler ConnectionRequest
		{
			// Adding the same delegate twice makes two sinks, and removing it once unadvises only
			// the first match.
			add { Advise(h => h.m_ConnectionRequestDelegate = value); }
			// Delegate Equals compares target and method, so a separate delegate to the same
			// method still matches.
			remove { Unadvise(h => h.m_ConnectionRequestDelegate != null && h.m_ConnectionRequestDelegate.Equals(value)); }
		}

		public event __WSN_ClientConnectedEventHandler ClientConnected
		{
			add { Advise(h => h.m_ClientConnectedDelegate = value); }
			remove { Unadvise(h => h.m_ClientConnectedDelegate != null && h.m_ClientConnectedDelegate.Equals(value)); }
		}

		public event __WSN_IncomingDataEventHandler IncomingData
		{
			add { Advise(h => h.m_IncomingDataDelegate = value); }
			remove { Unadvise(h => h.m_IncomingDataDelegate != null && h.m_IncomingDataDelegate.Equals(value)); }
		}

		public event __WSN_ConnectionTerminatedEventHandler ConnectionTerminated
		{
			add { Advise(h => h.m_ConnectionTerminatedDelegate = value); }
			remove { Unadvise(h => h.m_ConnectionTerminatedDelegate != null && h.m_ConnectionTerminatedDelegate.Equals(value)); }
		}

		/// <summary>
		/// Unadvises every sink and releases the connection point. A later add finds it null and
		/// calls Init again.
		/// </summary>
		public void Dispose()
		{
			lock (this)
			{
				if (m_ConnectionPoint == null)
				{
					return;
				}
				// The list is not emptied item by item here; it is dropped as a whole after the
				// loop.
				foreach (__WSN_SinkHelper helper in m_aEventSinkHelpers)
				{
					m_ConnectionPoint.Unadvise(helper.m_dwCookie);
				}
				Marshal.ReleaseComObject(m_ConnectionPoint);
				m_ConnectionPoint = null;
				m_aEventSinkHelpers = null;
			}
		}
	}
}
