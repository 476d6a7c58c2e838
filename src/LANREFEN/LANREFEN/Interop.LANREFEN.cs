/*
 * Declares the managed view of a COM socket control so .NET code can call it and receive its
 * events. IWinsockControl carries the full set of properties and methods. IWinsockCommands repeats
 * five of those methods under the same dispatch ids. IWinsockEvents is the dispatch-only sink the
 * control raises events through, and the delegates at the end match its eight event signatures so
 * handlers can be attached. No member here has a managed body, so every call is forwarded to the
 * COM object.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace LANREFEN
{
    /// <summary>
    /// The Guid is the interface id the runtime uses when it queries the COM object, so it must
    /// match the registered interface exactly or casts to this type fail. With no InterfaceType
    /// attribute the interface is treated as dual, so member order has to follow the COM vtable.
    /// Reordering or inserting members would call the wrong slots.
    /// </summary>
    [ComImport]
    [Guid("925377CF-3BF8-45BD-873B-E7326E5C2152")]
    [TypeLibType(TypeLibTypeFlags.FHidden)]
    public interface IWinsockControl
    {
        /// <summary>
        /// Late-bound calls find each member by its DispId, so these values must stay equal to
        /// those in the control's type library.
        /// </summary>
        [DispId(1073938440)]
        string LastErrorDesc
        {
            // InternalCall together with ComImport leaves this accessor without a body. The
            // runtime routes the call to the COM object and converts the returned BSTR into a .NET
            // string.
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(1073938440)]
            [return: MarshalAs(UnmanagedType.BStr)]
            get;
            // The value is marshaled as a BSTR in one direction only, so nothing flows back to the
            // caller through the argument.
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
        /// <summary>
        /// AutoReListen defaults to false at each call site, which compiles that value into callers
        /// that omit it. Changing the default here does not affect callers that are already
        /// compiled.
        /// </summary>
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
        /// The remote port is passed as a string, while StartListening takes its port as an int.
        /// MaxTimeout becomes -1 when the caller leaves it out.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809359)]
        bool OpenConnection([In][MarshalAs(UnmanagedType.BStr)] string RemoteHostNameOrIP, [In][MarshalAs(UnmanagedType.BStr)] string RemotePort, [In] int MaxTimeout = -1);
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809360)]
        void CloseConnection();
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809362)]
        void SendData([In][MarshalAs(UnmanagedType.BStr)] string DataStr);
        /// <summary>
        /// This property is read-only and typed with the WSNStatusConstants enum, whereas WSStatus
        /// below exposes a plain int.
        /// </summary>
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
    /// Repeats StartListening, StopListening, OpenConnection, CloseConnection and SendData with the
    /// same dispatch ids and signatures as IWinsockControl. Code holding only this interface can
    /// reach those operations without the properties. As a vtable interface, these five methods
    /// must stay in the COM order.
    /// </summary>
    [ComImport]
    [TypeLibType(TypeLibTypeFlags.FDispatchable | TypeLibTypeFlags.FNonExtensible | TypeLibTypeFlags.FDual | TypeLibTypeFlags.FHidden)]
    [Guid("01877759-DA70-449D-AD77-BDBEFC077CCB")]
    public interface IWinsockCommands
    {
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809353)]
        bool StartListening([In] int LocalPort, [In] bool AutoReListen = false);
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809354)]
        void StopListening();
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809359)]
        bool OpenConnection([In][MarshalAs(UnmanagedType.BStr)] string RemoteHostNameOrIP, [In][MarshalAs(UnmanagedType.BStr)] string RemotePort, [In] int MaxTimeout = -1);
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809360)]
        void CloseConnection();
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809362)]
        void SendData([In][MarshalAs(UnmanagedType.BStr)] string DataStr);
    }

    /// <summary>
    /// InterfaceIsIDispatch makes the control call these members through IDispatch::Invoke by
    /// DispId, so the ids, not the member order, decide which method runs. The ids are not in
    /// declaration order; for example, ClientConnected is 6 though it is listed second.
    /// </summary>
    [TypeLibType(TypeLibTypeFlags.FDispatchable | TypeLibTypeFlags.FNonExtensible | TypeLibTypeFlags.FHidden)]
    [Guid("C42BBCDD-6C0C-4CDA-A75D-6A1FE4B6087E")]
    [InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    [ComImport]
    public interface IWinsockEvents
    {
        /// <summary>
        /// Accept is passed by reference in both directions, so whatever value a handler leaves in
        /// it goes back to the control when the call returns. PreserveSig keeps the signature
        /// exactly as written, with no HRESULT mapped to an exception.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(1)]
        void ConnectionRequest([In][MarshalAs(UnmanagedType.BStr)] string hostname, [In][MarshalAs(UnmanagedType.BStr)] string HostIP, [In][Out] ref bool Accept);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(6)]
        void ClientConnected();
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(2)]
        void IncomingData([In][MarshalAs(UnmanagedType.BStr)] string DataStr);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(3)]
        void ConnectionTerminated();
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(4)]
        void ConnectSuccess();
        [DispId(5)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void ConnectFailed();
        [DispId(7)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void ConnectionError();
        [DispId(8)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void OutgoingData([In][MarshalAs(UnmanagedType.BStr)] string DataStr);
    }

    /// <summary>
    /// ComVisible(false) keeps these delegates out of what is exposed to COM. Each one mirrors the
    /// IWinsockEvents method named by its suffix.
    /// </summary>
    [ComVisible(false)]
    public delegate void __WSN_ClientConnectedEventHandler();
    [ComVisible(false)]
    public delegate void __WSN_ConnectFailedEventHandler();
    [ComVisible(false)]
    public delegate void __WSN_ConnectSuccessEventHandler();
    [ComVisible(false)]
    public delegate void __WSN_ConnectionErrorEventHandler();
    /// <summary>
    /// The ref bool lets a handler's decision flow back to the caller, just as in
    /// IWinsockEvents.ConnectionRequest.
    /// </summary>
    [ComVisible(false)]
    public delegate void __WSN_ConnectionRequestEventHandler([In][MarshalAs(UnmanagedType.BStr)] string hostname, [In][MarshalAs(UnmanagedType.BStr)] string HostIP, [In][Out] ref bool Accept);
    [ComVisible(false)]
    public delegate void __WSN_ConnectionTerminatedEventHandler();
    /// <summary>
    /// Both data delegates take a single string, matching IncomingData and OutgoingData.
    /// </summary>
    [ComVisible(false)]
    public delegate void __WSN_IncomingDataEventHandler([In][MarshalAs(UnmanagedType.BStr)] string DataStr);
    [ComVisible(false)]
    public delegate void __WSN_OutgoingDataEventHandler([In][MarshalAs(UnmanagedType.BStr)] string DataStr);
}
