/*
 * Declares the managed view of a COM socket component so that .NET code can drive it and receive
 * its events. IWsnControl and WSNClass expose properties and methods that are identified by DispId
 * and have no managed body, so each call is routed to the COM object. WSNStatusConstants gives
 * names to the values that Status returns. __WSN_SinkHelper implements IWinsockEvents so the
 * component's event calls land on it, and it forwards each event to a delegate field only when
 * that field has been set.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace LANREFEN
{
	/// <summary>
	/// The getter and setter of each property share one DispId, so both accessors resolve to a
	/// single dispatch member, for example 0x40030009 for TimeOut. The FHidden flag marks the
	/// interface as hidden in the type library.
	/// </summary>
	[ComImport]
	[TypeLibType(TypeLibTypeFlags.FHidden)]
	[Guid("9F66A443-67C8-4616-BD5F-9DC153EDE327")]
	public interface IWsnControl
	{
		/// <summary>
		/// The string is marshaled as a BSTR in both directions, so .NET strings convert to and
		/// from COM strings at the call boundary.
		/// </summary>
		[DispId(0x40030008)]
		string LastErrorDesc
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
		int TimeOut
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
		/// AutoReListen is optional, so a caller that omits it passes false. The bool result comes
		/// straight back from the component.
		/// </summary>
		[DispId(0x60030009)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		bool StartListening([In] int LocalPort, [Optional, DefaultParameterValue(false), In] bool AutoReListen);
		[DispId(0x6003000a)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		void StopListening();

		/// <summary>
		/// LocalIP is read-only, with only a getter, so it cannot be assigned from managed code.
		/// </summary>
		[DispId(0x68030008)]
		string LocalIP
		{
			[DispId(0x68030008)]
			[MethodImpl(MethodImplOptions.InternalCall)]
			[return: MarshalAs(UnmanagedType.BStr)]
			get;
		}

		[DispId(0x68030007)]
		string LocalHostName
		{
			[DispId(0x68030007)]
			[MethodImpl(MethodImplOptions.InternalCall)]
			[return: MarshalAs(UnmanagedType.BStr)]
			get;
		}

		/// <summary>
		/// RemotePort is passed as a string, not a number. MaxTimeout defaults to -1 when it is
		/// omitted.
		/// </summary>
		[DispId(0x6003000f)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		bool OpenConnection([In] [MarshalAs(UnmanagedType.BStr)] string RemoteHostNameOrIP, [In] [MarshalAs(UnmanagedType.BStr)] string RemotePort, [Optional, DefaultParameterValue(-1), In] int MaxTimeout);
		[DispId(0x60030010)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		void CloseConnection();
		[DispId(0x60030012)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		void SendData([In] [MarshalAs(UnmanagedType.BStr)] string DataStr);

		/// <summary>
		/// Status is read-only and is typed as WSNStatusConstants, while WSStatus returns a plain
		/// int.
		/// </summary>
		[DispId(0x68030006)]
		WSNStatusConstants Status
		{
			[DispId(0x68030006)]
			[MethodImpl(MethodImplOptions.InternalCall)]
			get;
		}

		[DispId(0x68030005)]
		int WSStatus
		{
			[DispId(0x68030005)]
			[MethodImpl(MethodImplOptions.InternalCall)]
			get;
		}

		[DispId(0x40030018)]
		bool EnableBugfix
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
		short WinsockMode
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
		bool SimpleCommandMode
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
		bool DebugLog
		{
			[DispId(0x68030014)]
			[MethodImpl(MethodImplOptions.InternalCall)]
			get;
			[DispId(0x68030014)]
			[MethodImpl(MethodImplOptions.InternalCall)]
			[param: In]
			set;
		}
	}
	[TypeLibType(TypeLibTypeFlags.FCanCreate)]
	[ClassInterface(ClassInterfaceType.None)]
	[ComSourceInterfaces("LANREFEN.IWinsockEvents\0\0")]
	[Guid("D72A6507-21B1-4AF9-85C5-0DBC378C58E7")]
	[ComImport]
	public partial class WSNClass : IWinsockCommands, IWsnControl, __WSN_Event
	{
		/// <summary>
		/// These methods are extern InternalCall with no managed body, so the runtime passes each
		/// call to the COM object using the marshaling attributes declared here.
		/// </summary>
		[DispId(0x60030009)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		public virtual extern bool StartListening([In] int LocalPort, [Optional, DefaultParameterValue(false), In] bool AutoReListen);
		[DispId(0x6003000a)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		public virtual extern void StopListening();

		[DispId(0x6003000f)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		public virtual extern bool OpenConnection([In] [MarshalAs(UnmanagedType.BStr)] string RemoteHostNameOrIP, [In] [MarshalAs(UnmanagedType.BStr)] string RemotePort, [Optional, DefaultParameterValue(-1), In] int MaxTimeout);
		[DispId(0x60030010)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		public virtual extern void CloseConnection();
		[DispId(0x60030012)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		public virtual extern void SendData([In] [MarshalAs(UnmanagedType.BStr)] string DataStr);
	}
	/// <summary>
	/// The values run from 0 to 3, as Status reports them. Casting any other integer to this type
	/// still compiles, but it gives an unnamed value.
	/// </summary>
	[Guid("094AB921-D0CD-4151-A5BD-F7E9E721A960")]
	public enum WSNStatusConstants
	{
		wsnsIdle = 0,
		wsnsListening = 1,
		wsnsConnected = 2,
		wsnsConnecting = 3
	}
	/// <summary>
	/// Each event method below checks its own delegate for null before calling it, so an event that
	/// has no handler is dropped without error.
	/// </summary>
	[ClassInterface(ClassInterfaceType.None)]
	internal sealed class __WSN_SinkHelper : IWinsockEvents
	{
		/// <summary>
		/// The constructor sets this to 0, and nothing in this class reads or changes it.
		/// </summary>
		public int m_dwCookie;
		public __WSN_OutgoingDataEventHandler m_OutgoingDataDelegate;
		public __WSN_ConnectionErrorEventHandler m_ConnectionErrorDelegate;
		public __WSN_ConnectFailedEventHandler m_ConnectFailedDelegate;
		public __WSN_ConnectSuccessEventHandler m_ConnectSuccessDelegate;
		public __WSN_ConnectionTerminatedEventHandler m_ConnectionTerminatedDelegate;
		public __WSN_IncomingDataEventHandler m_IncomingDataDelegate;
		public __WSN_ClientConnectedEventHandler m_ClientConnectedDelegate;
		public __WSN_ConnectionRequestEventHandler m_ConnectionRequestDelegate;

		/// <summary>
		/// The payload string is passed to the handler unchanged.
		/// </summary>
		public void OutgoingData([In] [MarshalAs(UnmanagedType.BStr)] string DataStr)
		{
			if (m_OutgoingDataDelegate != null)
			{
				m_OutgoingDataDelegate(DataStr);
			}
		}

		public void ConnectionError()
		{
			if (m_ConnectionErrorDelegate != null)
			{
				m_ConnectionErrorDelegate();
			}
		}

		public void ConnectFailed()
		{
			if (m_ConnectFailedDelegate != null)
			{
				m_ConnectFailedDelegate();
			}
		}

		public void ConnectSuccess()
		{
			if (m_ConnectSuccessDelegate != null)
			{
				m_ConnectSuccessDelegate();
			}
		}

		public void ConnectionTerminated()
		{
			if (m_ConnectionTerminatedDelegate != null)
			{
				m_ConnectionTerminatedDelegate();
			}
		}

		/// <summary>
		/// The incoming payload reaches the handler as the same string the component sent, already
		/// converted from a BSTR.
		/// </summary>
		public void IncomingData([In] [MarshalAs(UnmanagedType.BStr)] string DataStr)
		{
			if (m_IncomingDataDelegate != null)
			{
				m_IncomingDataDelegate(DataStr);
			}
		}

		public void ClientConnected()
		{
			if (m_ClientConnectedDelegate != null)
			{
				m_ClientConnectedDelegate();
			}
		}

		/// <summary>
		/// Accept is passed by ref so the handler's decision flows back to the component; with no
		/// handler, Accept keeps the value the component supplied.
		/// </summary>
		public void ConnectionRequest([In] [MarshalAs(UnmanagedType.BStr)] string hostname, [In] [MarshalAs(UnmanagedType.BStr)] string HostIP, ref bool Accept)
		{
			if (m_ConnectionRequestDelegate != null)
			{
				m_ConnectionRequestDelegate(hostname, HostIP, ref Accept);
			}
		}

		/// <summary>
		/// Every delegate starts out null, so no event reaches managed code until its field is
		/// assigned.
		/// </summary>
		internal __WSN_SinkHelper()
		{
			m_dwCookie = 0;
			m_OutgoingDataDelegate = null;
			m_ConnectionErrorDelegate = null;
			m_ConnectFailedDelegate = null;
			m_ConnectSuccessDelegate = null;
			m_ConnectionTerminatedDelegate = null;
			m_IncomingDataDelegate = null;
			m_ClientConnectedDelegate = null;
			m_ConnectionRequestDelegate = null;
		}
	}
}
