/*
 * Declares four COM interfaces, each with its own GUID, through which managed code calls a native
 * control via runtime interop; they hold no managed logic. All four list the same fifteen members
 * in the same order, with the same signatures and DispIds, so a caller can switch between them by
 * changing only the interface type it casts to. Casting a COM object to one of them makes the
 * runtime query for that interface's GUID, and the cast fails with InvalidCastException if the
 * object does not expose it. Every member is InternalCall, so the runtime's COM bridge supplies
 * each body.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using LANREFEN;
namespace WinsockNetwork
{
	/// <summary>
	/// No InterfaceType attribute is declared, so the runtime treats this interface as dual.
	/// Early-bound calls go through the vtable in the order the members are listed here, not by
	/// DispId. Reordering, inserting or removing a member shifts every later slot, and calls then
	/// reach the wrong native method. FHidden only hides the interface from type-library
	/// browsers and does not change how calls bind.
	/// </summary>
	[TypeLibType(TypeLibTypeFlags.FHidden)]
	[Guid("2A724541-1BFE-4F19-BD12-231FBC0BE3F7")]
	[ComImport]
	public interface IWinsockControlV1
	{
		/// <summary>
		/// The getter and setter take two separate vtable slots, getter first, and both answer to
		/// the same DispId. Late-bound callers tell them apart by the property-get or property-put
		/// invoke kind.
		/// </summary>
		[DispId(1073938440)]
		string LastErrorDesc
		{
			// The marshaler turns the native BSTR result into a managed string and frees the BSTR
			// afterwards.
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(1073938440)]
			[return: MarshalAs(UnmanagedType.BStr)]
			get;
			// [In] sends the value only toward the native side, and the string is marshaled as a
			// BSTR for the call.
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(1073938440)]
			[param: In]
			[param: MarshalAs(UnmanagedType.BStr)]
			set;
		}

		/// <summary>
		/// TimeOut is a 32-bit signed int, so the native property must use the same width. Changing
		/// the type here would misalign the arguments of every call to this slot.
		/// </summary>
		[DispId(1073938441)]
		int TimeOut
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(1073938441)]
			get;
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(1073938441)]
			[param: In]
			set;
		}

		/// <summary>
		/// PreserveSig is not set, so the native method returns an HRESULT and the bool comes back
		/// as a hidden out value. A failing HRESULT is thrown as an exception rather than showing
		/// up as false. For COM interfaces the bool marshals as a VARIANT_BOOL by default. Callers
		/// that omit AutoReListen get false, which the C# compiler writes in at the call site.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809353)]
		bool StartListening([In] int LocalPort, [In] bool AutoReListen = false);

		/// <summary>
		/// With no return value, a failure here can only surface as an exception raised from the
		/// HRESULT.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809354)]
		void StopListening();

		/// <summary>
		/// LocalIP and LocalHostName are read-only, so each takes exactly one slot.
		/// </summary>
		[DispId(1745027080)]
		string LocalIP
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(1745027080)]
			[return: MarshalAs(UnmanagedType.BStr)]
			get;
		}

		[DispId(1745027079)]
		string LocalHostName
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(1745027079)]
			[return: MarshalAs(UnmanagedType.BStr)]
			get;
		}

		/// <summary>
		/// RemotePort is passed as a string, not a number. When MaxTimeout is omitted, -1 is
		/// compiled into the caller's code, so changing the default here only affects callers that
		/// are recompiled.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809359)]
		bool OpenConnection([In] [MarshalAs(UnmanagedType.BStr)] string RemoteHostNameOrIP, [In] [MarshalAs(UnmanagedType.BStr)] string RemotePort, [In] int MaxTimeout = -1);

		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809360)]
		void CloseConnection();

		/// <summary>
		/// DataStr is marshaled as a BSTR, a length-prefixed UTF-16 string, so the data reaches the
		/// native side as text rather than as a byte array.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809362)]
		void SendData([In] [MarshalAs(UnmanagedType.BStr)] string DataStr);

		/// <summary>
		/// The WSNStatusConstants enum from LANREFEN marshals as its underlying integer, so its
		/// member values must match the numbers the native getter returns.
		/// </summary>
		[DispId(1745027078)]
		WSNStatusConstants Status
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(1745027078)]
			get;
		}

		/// <summary>
		/// WSStatus is a plain read-only int, separate from the enum-typed Status.
		/// </summary>
		[DispId(1745027077)]
		int WSStatus
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(1745027077)]
			get;
		}

		[DispId(1073938456)]
		bool EnableBugfix
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(1073938456)]
			get;
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(1073938456)]
			[param: In]
			set;
		}

		/// <summary>
		/// WinsockMode is the only 16-bit member; the native property must take a short, not the
		/// 32-bit int used by TimeOut and WSStatus.
		/// </summary>
		[DispId(1745027091)]
		short WinsockMode
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(1745027091)]
			get;
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(1745027091)]
			[param: In]
			set;
		}

		[DispId(1073938465)]
		bool SimpleCommandMode
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(1073938465)]
			get;
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(1073938465)]
			[param: In]
			set;
		}

		/// <summary>
		/// DebugLog is last in the list, so its setter holds the final slot. A member appended
		/// after it moves no existing slot, while any insertion earlier does.
		/// </summary>
		[DispId(1745027092)]
		bool DebugLog
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(1745027092)]
			get;
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(1745027092)]
			[param: In]
			set;
		}
	}
	/// <summary>
	/// This is a second interface with its own GUID and the same member list, order and DispIds as
	/// IWinsockControlV1, so the slot rule described there applies here too. Editing one interface
	/// without the others makes them diverge for callers that switch between them.
	/// </summary>
	[TypeLibType(TypeLibTypeFlags.FHidden)]
	[Guid("0F51610F-BEF3-4DF3-9EC1-937C09DAD39F")]
	[ComImport]
	public interface IWinsockControlV2
	{
		[DispId(1073938440)]
		string LastErrorDesc
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(1073938440)]
			[return: MarshalAs(UnmanagedType.BStr)]
			get;
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(1073938440)]
			[param: In]
			[param: MarshalAs(UnmanagedType.BStr)]
			set;
		}

		[DispId(1073938441)]
		int TimeOut
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(1073938441)]
			get;
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(1073938441)]
			[param: In]
			set;
		}

		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809353)]
		bool StartListening([In] int LocalPort, [In] bool AutoReListen = false);

		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809354)]
		void StopListening();

		[DispId(1745027080)]
		string LocalIP
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(1745027080)]
			[return: MarshalAs(UnmanagedType.BStr)]
			get;
		}

		[DispId(1745027079)]
		string LocalHostName
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(1745027079)]
			[return: MarshalAs(UnmanagedType.BStr)]
			get;
		}

		/// <summary>
		/// This matches the signature in IWinsockControlV1; keeping the three arguments and their
		/// marshaling identical across the interfaces is what lets callers swap one for another.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809359)]
		bool OpenConnection([In] [MarshalAs(UnmanagedType.BStr)] string RemoteHostNameOrIP, [In] [MarshalAs(UnmanagedType.BStr)] string RemotePort, [In] int MaxTimeout = -1);

		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809360)]
		void CloseConnection();

		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809362)]
		void SendData([In] [MarshalAs(UnmanagedType.BStr)] string DataStr);

		[DispId(1745027078)]
		WSNStatusConstants Status
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(1745027078)]
			get;
		}

		[DispId(1745027077)]
		int WSStatus
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(1745027077)]
			get;
		}

		[DispId(1073938456)]
		bool EnableBugfix
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(1073938456)]
			get;
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(1073938456)]
			[param: In]
			set;
		}

		[DispId(1745027091)]
		short WinsockMode
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(1745027091)]
			get;
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(1745027091)]
			[param: In]
			set;
		}

		[DispId(1073938465)]
		bool SimpleCommandMode
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(1073938465)]
			get;
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(1073938465)]
			[param: In]
			set;
		}

		[DispId(1745027092)]
		bool DebugLog
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(1745027092)]
			get;
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(1745027092)]
			[param: In]
			set;
		}
	}
	/// <summary>
	/// This is a third interface with its own GUID; its members repeat IWinsockControlV1 exactly,
	/// in the same order.
	/// </summary>
	[TypeLibType(TypeLibTypeFlags.FHidden)]
	[Guid("3C7A69A6-9F45-473E-A2AC-448ADDFEEB0B")]
	[ComImport]
	public interface IWinsockControlV3
	{
		[DispId(1073938440)]
		string LastErrorDesc
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(1073938440)]
			[return: MarshalAs(UnmanagedType.BStr)]
			get;
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(1073938440)]
			[param: In]
			[param: MarshalAs(UnmanagedType.BStr)]
			set;
		}

		[DispId(1073938441)]
		int TimeOut
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(1073938441)]
			get;
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(1073938441)]
			[param: In]
			set;
		}

		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809353)]
		bool StartListening([In] int LocalPort, [In] bool AutoReListen = false);

		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809354)]
		void StopListening();

		[DispId(1745027080)]
		string LocalIP
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(1745027080)]
			[return: MarshalAs(UnmanagedType.BStr)]
			get;
		}

		[DispId(1745027079)]
		string LocalHostName
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(1745027079)]
			[return: MarshalAs(UnmanagedType.BStr)]
			get;
		}

		/// <summary>
		/// Both strings go out as BSTRs and MaxTimeout defaults to -1 here as in the other
		/// interfaces, so a call compiles the same way against any of the four.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809359)]
		bool OpenConnection([In] [MarshalAs(UnmanagedType.BStr)] string RemoteHostNameOrIP, [In] [MarshalAs(UnmanagedType.BStr)] string RemotePort, [In] int MaxTimeout = -1);

		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809360)]
		void CloseConnection();

		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809362)]
		void SendData([In] [MarshalAs(UnmanagedType.BStr)] string DataStr);

		[DispId(1745027078)]
		WSNStatusConstants Status
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(1745027078)]
			get;
		}

		[DispId(1745027077)]
		int WSStatus
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(1745027077)]
			get;
		}

		[DispId(1073938456)]
		bool EnableBugfix
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(1073938456)]
			get;
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(1073938456)]
			[param: In]
			set;
		}

		[DispId(1745027091)]
		short WinsockMode
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(1745027091)]
			get;
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(1745027091)]
			[param: In]
			set;
		}

		[DispId(1073938465)]
		bool SimpleCommandMode
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(1073938465)]
			get;
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(1073938465)]
			[param: In]
			set;
		}

		[DispId(1745027092)]
		bool DebugLog
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(1745027092)]
			get;
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(1745027092)]
			[param: In]
			set;
		}
	}

	/// <summary>
	/// This is a fourth interface with its own GUID. The runtime binds to it only when the native
	/// object answers a query for this GUID, even though its members match the other three.
	/// </summary>
	[TypeLibType(TypeLibTypeFlags.FHidden)]
	[Guid("C71F68B0-DD7D-4762-9A17-F9A8B7FD3962")]
	[ComImport]
	public interface IWinsockControlV4
	{
		[DispId(1073938440)]
		string LastErrorDesc
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(1073938440)]
			[return: MarshalAs(UnmanagedType.BStr)]
			get;
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(1073938440)]
			[param: In]
			[param: MarshalAs(UnmanagedType.BStr)]
			set;
		}

		[DispId(1073938441)]
		int TimeOut
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(1073938441)]
			get;
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(1073938441)]
			[param: In]
			set;
		}

		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809353)]
		bool StartListening([In] int LocalPort, [In] bool AutoReListen = false);

		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809354)]
		void StopListening();

		[DispId(1745027080)]
		string LocalIP
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(1745027080)]
			[return: MarshalAs(UnmanagedType.BStr)]
			get;
		}

		[DispId(1745027079)]
		string LocalHostName
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(1745027079)]
			[return: MarshalAs(UnmanagedType.BStr)]
			get;
		}

		/// <summary>
		/// A false result or a thrown exception are the two ways this call can report that no
		/// connection was made.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809359)]
		bool OpenConnection([In] [MarshalAs(UnmanagedType.BStr)] string RemoteHostNameOrIP, [In] [MarshalAs(UnmanagedType.BStr)] string RemotePort, [In] int MaxTimeout = -1);

		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809360)]
		void CloseConnection();

		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809362)]
		void SendData([In] [MarshalAs(UnmanagedType.BStr)] string DataStr);

		[DispId(1745027078)]
		WSNStatusConstants Status
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(1745027078)]
			get;
		}

		[DispId(1745027077)]
		int WSStatus
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(1745027077)]
			get;
		}

		[DispId(1073938456)]
		bool EnableBugfix
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(1073938456)]
			get;
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(1073938456)]
			[param: In]
			set;
		}

		[DispId(1745027091)]
		short WinsockMode
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(1745027091)]
			get;
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(1745027091)]
			[param: In]
			set;
		}

		[DispId(1073938465)]
		bool SimpleCommandMode
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(1073938465)]
			get;
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(1073938465)]
			[param: In]
			set;
		}

		/// <summary>
		/// DebugLog also ends this interface, so its getter and setter are the last two slots here,
		/// just as in the other three.
		/// </summary>
		[DispId(1745027092)]
		bool DebugLog
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(1745027092)]
			get;
			// The setter comes after the getter in the vtable, matching the order in which the
			// accessors are listed.
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(1745027092)]
			[param: In]
			set;
		}
	}
}
