/*
 * Exposes a COM type library to .NET, so managed code can call a utility object and receive its
 * one parameterless notification. The runtime forwards each extern method on CommonClass to the
 * COM object through the dual _Common interface, which uses the same DispIds. Strings travel as
 * BSTRs, and most arguments are passed by ref, so the COM side may overwrite the caller's
 * variables. The __WaitForEvent source interface, the sink helper and the delegate carry
 * EventReceived calls from the COM object to managed handlers.
 */
#pragma warning disable CS1591

[assembly: System.Runtime.InteropServices.ImportedFromTypeLib("CompassUtil")]

namespace CompassUtil
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;
    
    
    /// <summary>
    /// Chooses the database that GetIdentityValue works on. The COM side receives the numeric
    /// values 1 and 2, so renumbering them would change which database is meant.
    /// </summary>
    [Guid("51C932F6-CCCC-4AE5-9BFB-4D9F27D4FF42")]
    public enum dbName
    {
        
        dbFixed = 1,
        
        dbDownload = 2,
    }
    
    /// <summary>
    /// Handler type for EventReceived, with no arguments and no return value, matching the single
    /// method of __WaitForEvent. ComVisible(false) keeps it out of anything exported to COM.
    /// </summary>
    [ComVisible(false)]
    public delegate void __WaitForEvent_EventReceivedEventHandler();
    
    #pragma warning disable 0108
    #pragma warning disable 0114
    /// <summary>
    /// Outgoing interface that the COM object calls. It is IDispatch-only, so the call arrives
    /// through Invoke using DispId 1, not through a vtable slot.
    /// </summary>
    [ComImport()]
    [Guid("EBA92BB4-3BB8-4C0D-953E-917C71966A5F")]
    [InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    [TypeLibType(TypeLibTypeFlags.FHidden | TypeLibTypeFlags.FNonExtensible | TypeLibTypeFlags.FDispatchable)]
    public interface __WaitForEvent
    {
        /// <summary>
        /// PreserveSig keeps the declared signature, so the runtime does not turn a failure result
        /// into an exception.
        /// </summary>
        [DispId(1)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void EventReceived();
    }
    
    #pragma warning disable 0108
    #pragma warning disable 0114
    [ComImport()]
    [Guid("CBC49A85-E484-4CDE-A199-9AB2CF5F0389")]
    [TypeLibType(TypeLibTypeFlags.FHidden | TypeLibTypeFlags.FDual | TypeLibTypeFlags.FNonExtensible | TypeLibTypeFlags.FDispatchable)]
    public interface _Common
    {
        /// <summary>
        /// Both IDs are passed by ref, so the call may write back into them. DeleteE2File takes the
        /// same pair by value.
        /// </summary>
        [DispId(1610809344)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string GetE2File(ref int lngAccountID, ref int lngCommID);
        /// <summary>
        /// All three strings are passed by value, so this call cannot change the caller's
        /// variables.
        /// </summary>
        [DispId(1610809345)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string ini_get([MarshalAs(UnmanagedType.BStr)] string strSection, [MarshalAs(UnmanagedType.BStr)] string strKey, [MarshalAs(UnmanagedType.BStr)] string strDefault);
        [DispId(1610809346)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string GetCommandDescription(ref int lngCommandID);
        [DispId(1610809347)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        int GetCommandID([MarshalAs(UnmanagedType.BStr)] ref string strCommandDesc);
        [DispId(1610809349)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string GetMessage(ref int lngErrNumber);
        [DispId(1610809350)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        short GetCompanyGroup(ref int lngParentID);
        /// <summary>
        /// The second argument is an optional object marshaled as a VARIANT, so it can hold any
        /// value the COM side accepts. Because it is ref, it may come back changed.
        /// </summary>
        [DispId(1610809351)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        int GetPanelID(ref int lngAccountID, [MarshalAs(UnmanagedType.Struct)] [Optional] ref object lngPanel_Type_Rev_ID);
        [DispId(1610809352)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        int GetCompanyID(ref int lngPanel_Type_Rev_ID, [Optional] ref int lngPanel_name_id);
        [DispId(1610809353)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        int GetParentID(ref int lngCompanyID);
        [DispId(1610809354)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        short GetCompanyGroupEx(ref int lPanelNameID);
        /// <summary>
        /// The table and field names and the dbName selector are all passed by ref, so any of them
        /// may be overwritten.
        /// </summary>
        [DispId(1610809355)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        int GetIdentityValue([MarshalAs(UnmanagedType.BStr)] ref string strTableName, [MarshalAs(UnmanagedType.BStr)] ref string strFieldName, ref CompassUtil.dbName intDB);
        [DispId(1610809356)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string ChangeDateTimeToXMLFormat(ref System.DateTime dtValue);
        [DispId(1610809357)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string FormatDate([MarshalAs(UnmanagedType.BStr)] ref string strDate);
        /// <summary>
        /// It has no return value, so anything it produces can only come back through the two ref
        /// strings. ProtocolID alone is passed by value.
        /// </summary>
        [DispId(1610809358)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void getCommSections(int ProtocolID, [MarshalAs(UnmanagedType.BStr)] ref string sectionInteractive, [MarshalAs(UnmanagedType.BStr)] ref string SectionServer);
        [DispId(1610809359)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        int GetProtocolID(ref int lngCompanyID);
        [DispId(1610809360)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        int GetPortNo(ref int ProtocolID, ref int lngIDFuture);
        [DispId(1610809361)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void DeleteE2File(int lngAccountID, int lngCommID);
    }
    
    /// <summary>
    /// The managed object handed to the COM source as its __WaitForEvent sink. When the COM object
    /// fires EventReceived, it calls this class, which passes the call on to the stored delegate.
    /// </summary>
    [ClassInterface(ClassInterfaceType.None)]
    [TypeLibType(TypeLibTypeFlags.FHidden)]
    public sealed class __WaitForEvent_SinkHelper : __WaitForEvent
    {
        
        /// <summary>
        /// The handler that EventReceived forwards to. While it is null, notifications are dropped.
        /// </summary>
        public __WaitForEvent_EventReceivedEventHandler m_EventReceivedDelegate;
        
        /// <summary>
        /// The constructor sets it to 0, and no member of this class reads it.
        /// </summary>
        public int m_dwCookie;
        
        public void EventReceived()
        {
            // This check means an event fired before any handler is stored does nothing instead of
            // throwing a NullReferenceException.
            if ((this.m_EventReceivedDelegate != null))
            {
                this.m_EventReceivedDelegate();
            }
        }
        
        /// <summary>
        /// Internal, so only code in this assembly can create a sink. It starts with no handler and
        /// a zero cookie.
        /// </summary>
        internal __WaitForEvent_SinkHelper()
        {
            this.m_dwCookie = 0;
            this.m_EventReceivedDelegate = null;
        }
    }
    
    /// <summary>
    /// A creatable coclass: constructing it creates the COM object identified by this Guid, and
    /// every member is extern and forwarded to that object. The ComSourceInterfaces string lists
    /// __WaitForEvent as the event source and ends in two null characters.
    /// </summary>
    [Guid("32EB8F4E-94E4-4DC9-9A99-A74F2ACAA37B")]
    [ComImport()]
    [TypeLibType(TypeLibTypeFlags.FCanCreate)]
    [ClassInterface(ClassInterfaceType.None)]
    [ComSourceInterfaces("CompassUtil.__WaitForEvent\0\0")]
    public class CommonClass : _Common, Common
    {
        [DispId(1610809344)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string GetE2File(ref int lngAccountID, ref int lngCommID);
        [DispId(1610809345)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string ini_get([MarshalAs(UnmanagedType.BStr)] string strSection, [MarshalAs(UnmanagedType.BStr)] string strKey, [MarshalAs(UnmanagedType.BStr)] string strDefault);
        [DispId(1610809346)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string GetCommandDescription(ref int lngCommandID);
        [DispId(1610809347)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern int GetCommandID([MarshalAs(UnmanagedType.BStr)] ref string strCommandDesc);
        [DispId(1610809349)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string GetMessage(ref int lngErrNumber);
        [DispId(1610809350)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern short GetCompanyGroup(ref int lngParentID);
        [DispId(1610809351)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern int GetPanelID(ref int lngAccountID, [MarshalAs(UnmanagedType.Struct)] [Optional] ref object lngPanel_Type_Rev_ID);
        [DispId(1610809352)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern int GetCompanyID(ref int lngPanel_Type_Rev_ID, [Optional] ref int lngPanel_name_id);
        [DispId(1610809353)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern int GetParentID(ref int lngCompanyID);
        [DispId(1610809354)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern short GetCompanyGroupEx(ref int lPanelNameID);
        [DispId(1610809355)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern int GetIdentityValue([MarshalAs(UnmanagedType.BStr)] ref string strTableName, [MarshalAs(UnmanagedType.BStr)] ref string strFieldName, ref CompassUtil.dbName intDB);
        [DispId(1610809356)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string ChangeDateTimeToXMLFormat(ref System.DateTime dtValue);
        [DispId(1610809357)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string FormatDate([MarshalAs(UnmanagedType.BStr)] ref string strDate);
        [DispId(1610809358)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void getCommSections(int ProtocolID, [MarshalAs(UnmanagedType.BStr)] ref string sectionInteractive, [MarshalAs(UnmanagedType.BStr)] ref string SectionServer);
        [DispId(1610809359)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern int GetProtocolID(ref int lngCompanyID);
        [DispId(1610809360)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern int GetPortNo(ref int ProtocolID, ref int lngIDFuture);
        [DispId(1610809361)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void DeleteE2File(int lngAccountID, int lngCommID);
        /// <summary>
        /// An extern event with no managed backing field, so the runtime's COM event support
        /// handles attaching and detaching. Attached handlers run when the COM object calls
        /// EventReceived.
        /// </summary>
        public virtual extern event __WaitForEvent_EventReceivedEventHandler EventReceived;
    }
}
