/*
 * Declares the managed COM interop surface for a set of base and homework components. It consists
 * of one creatable coclass whose extern methods the runtime forwards to the COM object, dual
 * interfaces that carry commands to the server, IDispatch-only event interfaces through which the
 * server calls back, and delegate types for handlers of those events. Commands go out through the
 * interface members, and replies arrive as IDispatch invocations on the event interfaces, matched
 * by DispId. Several of the objects take a BaseConnection value through let_BaseConnection.
 */
namespace TorteNix
{
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [GuidAttribute("6BBA630D-9DF2-4C28-B920-7D9F99E77D3D")]
    [ClassInterfaceAttribute(ClassInterfaceType.None)]
    [ComSourceInterfacesAttribute("TorteNix.IHomeworkEvents\0\0")]
    [TypeLibTypeAttribute(TypeLibTypeFlags.FCanCreate)]
    [ComImportAttribute()]
    public partial class HomeworkClass : IHomework, Homework, IHomeworkEvents_Event
    {
        /// <summary>
        /// Every method is extern with InternalCall on a ComImport class, so the runtime routes
        /// each call to the COM object created from the class GUID. SpecialName with the let_
        /// prefix exposes the COM by-value property setter as a plain method, so callers invoke it
        /// rather than assigning a property.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        [DispIdAttribute(201)]
        [SpecialName()]
        public virtual extern void let_BaseConnection([In, MarshalAs(UnmanagedType.Interface)] BaseConnection Value);

        /// <summary>
        /// The server returns a BSTR, which is converted to a managed string; its contents are
        /// defined by the server, not by this declaration.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        [DispIdAttribute(204)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string StartReceive();

        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        [DispIdAttribute(205)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string StopReceive();

        /// <summary>
        /// Returns void, so no result for the given KeyID and HomeworkID comes back from the call
        /// itself.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        [DispIdAttribute(206)]
        public virtual extern void GetHomeworkResultByID([In] int KeyID, [In] int HomeworkID);

        /// <summary>
        /// KeyIDs is one BSTR rather than an array. DataBuf is marshaled as a VARIANT
        /// (UnmanagedType.Struct), so whatever object is passed must be convertible to a VARIANT; a
        /// byte array, for example, becomes a SAFEARRAY.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        [DispIdAttribute(208)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string StartDownload([In, MarshalAs(UnmanagedType.BStr)] string KeyIDs, [In] int HomeworkID, [In, MarshalAs(UnmanagedType.BStr)] string HomeworkName, [In, MarshalAs(UnmanagedType.Struct)] object DataBuf);

        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        [DispIdAttribute(209)]
        public virtual extern void StopDownload();
    }

    /// <summary>
    /// FDual | FDispatchable with no InterfaceTypeAttribute leaves the default dual layout. The
    /// declaration order of the members therefore defines the vtable slots, and reordering or
    /// inserting members breaks early-bound calls even when the DispIds stay the same.
    /// </summary>
    [ComImportAttribute()]
    [GuidAttribute("CF948D43-3383-4458-9B01-31F3F72C1FA2")]
    [TypeLibTypeAttribute(((short)(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)))]
    public interface IAvoidItemsDownload
    {

        [DispIdAttribute(201)]
        [SpecialName()]
        void let_BaseConnection([In, MarshalAs(UnmanagedType.Interface)] BaseConnection Value);

        /// <summary>
        /// Takes only the key list and the data buffer, unlike HomeworkClass.StartDownload. DispIds
        /// are scoped per interface, so 202 here does not clash with the numbers used on other
        /// types.
        /// </summary>
        [DispIdAttribute(202)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string StartDownload([In, MarshalAs(UnmanagedType.BStr)] string KeyIDs, [In, MarshalAs(UnmanagedType.Struct)] object DataBuf);

        [DispIdAttribute(203)]
        void StopDownload();
    }

    /// <summary>
    /// InterfaceIsIDispatch means the server raises these events through IDispatch::Invoke, matched
    /// by DispId. A DispId that differs from the server's leaves the handler uncalled, while member
    /// order does not matter here.
    /// </summary>
    [InterfaceTypeAttribute(ComInterfaceType.InterfaceIsIDispatch)]
    [GuidAttribute("BDBEA09F-AF5D-4848-BF42-CBDA6734EF01")]
    [TypeLibTypeAttribute(TypeLibTypeFlags.FDispatchable)]
    [ComImportAttribute()]
    public interface IAvoidItemsDownloadEvents
    {

        /// <summary>
        /// Each call carries one KeyID with an integer status and a BSTR text; the meaning of the
        /// status values is defined by the server.
        /// </summary>
        [DispIdAttribute(201)]
        void DataDownload([In] int KeyID, [In] int DownloadStatus, [In, MarshalAs(UnmanagedType.BStr)] string DownloadInfo);
    }
    /// <summary>
    /// Hidden from COM by ComVisible(false). Its parameter list, including the BSTR marshaling,
    /// matches DataDownload exactly, which a handler for that event needs.
    /// </summary>
    [ComVisibleAttribute(false)]
    public delegate void IAvoidItemsDownloadEvents_DataDownloadEventHandler([In] int KeyID, [In] int DownloadStatus, [In, MarshalAs(UnmanagedType.BStr)] string DownloadInfo);

    /// <summary>
    /// A dual interface like IAvoidItemsDownload, so Open, Close and the BaseIP setter occupy
    /// vtable slots in that order.
    /// </summary>
    [ComImportAttribute()]
    [GuidAttribute("B0D1F8FE-1787-49F0-905D-6CB8F0AF0B96")]
    [TypeLibTypeAttribute(((short)(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)))]
    public interface IBaseConnection
    {

        /// <summary>
        /// BaseIDs is passed as a single BSTR, and Mode is a plain integer whose accepted values
        /// are decided by the server.
        /// </summary>
        [DispIdAttribute(201)]
        void Open([In] int Mode, [In, MarshalAs(UnmanagedType.BStr)] string BaseIDs);

        [DispIdAttribute(202)]
        void Close();

        /// <summary>
        /// Newer SDK: the IP address of a base reached over TCP/IP, set before Open.
        /// </summary>
        [DispIdAttribute(203)]
        string BaseIP { [param: In, MarshalAs(UnmanagedType.BStr)] set; }
    }

    /// <summary>
    /// Dispatch-only, so the three callbacks are delivered by DispId 201 to 203 and must keep those
    /// numbers.
    /// </summary>
    [ComImportAttribute()]
    [GuidAttribute("33D406A4-5729-4B40-A23C-52FEC1237270")]
    [TypeLibTypeAttribute(TypeLibTypeFlags.FDispatchable)]
    [InterfaceTypeAttribute(ComInterfaceType.InterfaceIsIDispatch)]
    public interface IBaseConnectionEvents
    {

        [DispIdAttribute(201)]
        void BaseOnLine([In] int BaseID, [In] int BaseState);

        /// <summary>
        /// DataBuf arrives as a VARIANT unwrapped to a managed object; its runtime type depends on
        /// what the server placed in it, so a handler has to check it before casting.
        /// </summary>
        [DispIdAttribute(202)]
        void OutputData([In, MarshalAs(UnmanagedType.Struct)] object DataBuf);

        [DispIdAttribute(203)]
        void InputData([In, MarshalAs(UnmanagedType.Struct)] object DataBuf);
    }
    [ComVisibleAttribute(false)]
    public delegate void IBaseConnectionEvents_BaseOnLineEventHandler([In] int BaseID, [In] int BaseState);
    [ComVisibleAttribute(false)]
    public delegate void IBaseConnectionEvents_InputDataEventHandler([In, MarshalAs(UnmanagedType.Struct)] object DataBuf);
    [ComVisibleAttribute(false)]
    public delegate void IBaseConnectionEvents_OutputDataEventHandler([In, MarshalAs(UnmanagedType.Struct)] object DataBuf);

    /// <summary>
    /// A dual interface with many members, where order again fixes the vtable. The Get methods
    /// return void, so whatever they read comes back through a separate path such as the
    /// IBaseManageEvents callbacks, whose parameter lists mirror the Set methods here.
    /// </summary>
    [ComImportAttribute()]
    [GuidAttribute("4E418CE8-7451-4FCF-B73E-19F1FEF21089")]
    [TypeLibTypeAttribute(((short)(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)))]
    public interface IBaseManage
    {

        [DispIdAttribute(201)]
        [SpecialName()]
        void let_BaseConnection([In, MarshalAs(UnmanagedType.Interface)] BaseConnection Value);

        /// <summary>
        /// The five values that SetBasicFeature writes are the same five that the BasicFeature
        /// event carries after the BaseID.
        /// </summary>
        [DispIdAttribute(202)]
        void GetBasicFeature([In] int BaseID);

        [DispIdAttribute(203)]
        void SetBasicFeature([In] int BaseID, [In] int KeyReportMode, [In] int KeyOffTime, [In] int BackLightMode, [In] int BuzzerMode, [In] int CommitMode);

        [DispIdAttribute(204)]
        void GetConfig([In] int BaseID);

        /// <summary>
        /// BaseID addresses the base and BaseNewID is a separate value. The BaseConfig event
        /// reports BaseChannel, KeyIDMin, KeyIDMax and RFPower, but has no new-ID parameter.
        /// </summary>
        [DispIdAttribute(205)]
        void SetConfig([In] int BaseID, [In] int BaseNewID, [In] int BaseChannel, [In] int KeyIDMin, [In] int KeyIDMax, [In] int RFPower);

        [DispIdAttribute(206)]
        void GetModelInfo([In] int BaseID);

        /// <summary>
        /// Returns a BSTR from the server. StopMatch takes no BaseID, so its signature does not tie
        /// it to a particular base.
        /// </summary>
        [DispIdAttribute(207)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string StartMatch([In] int BaseID);

        [DispIdAttribute(208)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string StopMatch();

        /// <summary>
        /// Password travels as a BSTR. The BaseSoftDog event returns only the two user parts, not
        /// the password.
        /// </summary>
        [DispIdAttribute(209)]
        void GetSoftDog([In] int BaseID, [In, MarshalAs(UnmanagedType.BStr)] string Password);

        [DispIdAttribute(210)]
        void SetSoftDog([In] int BaseID, [In, MarshalAs(UnmanagedType.BStr)] string Password, [In, MarshalAs(UnmanagedType.BStr)] string UserPart1, [In, MarshalAs(UnmanagedType.BStr)] string UserPart2);

        [DispIdAttribute(211)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string StartChannelEvaluate([In] int BaseID);

        [DispIdAttribute(212)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string StopChannelEvaluate();

        /// <summary>
        /// Address, MAC, subnet mask and gateway values are all passed as BSTRs, so their text
        /// format is whatever the server parses.
        /// </summary>
        [DispIdAttribute(213)]
        void GetIPAddress([In] int BaseID);

        [DispIdAttribute(214)]
        void SetIPAddress([In] int BaseID, [In, MarshalAs(UnmanagedType.BStr)] string Address);

        [DispIdAttribute(215)]
        void GetMACAddress([In] int BaseID);

        [DispIdAttribute(216)]
        void SetMACAddress([In] int BaseID, [In, MarshalAs(UnmanagedType.BStr)] string Address);

        [DispIdAttribute(217)]
        void SetBaseMatchCode([In] int BaseID, [In, MarshalAs(UnmanagedType.BStr)] string MatchCode);

        [DispIdAttribute(218)]
        void GetBaseMatchCode([In] int BaseID);

        [DispIdAttribute(219)]
        void SetModelInfo([In] int BaseID, [In] int HModel, [In] int HVer, [In] int SVer, [In, MarshalAs(UnmanagedType.BStr)] string HSerial);

        [DispIdAttribute(220)]
        void SetAddConfig([In] int BaseID, [In] int MatchMode, [In, MarshalAs(UnmanagedType.BStr)] string BaseName);

        [DispIdAttribute(221)]
        void GetAddConfig([In] int BaseID);

        /// <summary>
        /// The bool parameters carry no MarshalAs, so COM interop's default VARIANT_BOOL form
        /// applies. ChannelNumber sits beside four fixed channel slots, Channel1 to Channel4.
        /// </summary>
        [DispIdAttribute(222)]
        void SetMultichannel([In] int BaseID, [In] bool EnabledRelay, [In] bool EnabledKeypadApplyRelay, [In] int ChannelNumber, [In] int Channel1, [In] int Channel2, [In] int Channel3, [In] int Channel4);

        [DispIdAttribute(223)]
        void GetMultichannel([In] int BaseID);

        [DispIdAttribute(224)]
        void SetEnabledMobileBase([In] int BaseID, [In] bool Enabled);

        [DispIdAttribute(225)]
        void GetEnabledMobileBase([In] int BaseID);

        [DispIdAttribute(226)]
        void GetSubnetMask([In] int BaseID);

        [DispIdAttribute(227)]
        void SetSubnetMask([In] int BaseID, [In, MarshalAs(UnmanagedType.BStr)] string Mask);

        [DispIdAttribute(228)]
        void GetGatewayAddress([In] int BaseID);

        [DispIdAttribute(229)]
        void SetGatewayAddress([In] int BaseID, [In, MarshalAs(UnmanagedType.BStr)] string Address);

        /// <summary>
        /// Newer SDK: lets the base move to another channel on interference (ChannelAutoChange event).
        /// </summary>
        [DispIdAttribute(230)]
        void AutoChangeChannel([In] int BaseID);

        /// <summary>
        /// A read-write property of the same BaseConnection type that let_BaseConnection accepts;
        /// the two use separate DispIds, 201 and 231. Being declared last, it takes the final
        /// vtable slots.
        /// </summary>
        [DispIdAttribute(231)]
        BaseConnection BaseConnection { [return: MarshalAs(UnmanagedType.Interface)] get; [param: In, MarshalAs(UnmanagedType.Interface)] set; }
    }

    /// <summary>
    /// Dispatch-only like the other event interfaces, so DispIds 201 to 217 must match what the
    /// server raises.
    /// </summary>
    [ComImportAttribute()]
    [GuidAttribute("C342483C-B6DF-4E82-A8E8-E21567C43CD5")]
    [TypeLibTypeAttribute(TypeLibTypeFlags.FDispatchable)]
    [InterfaceTypeAttribute(ComInterfaceType.InterfaceIsIDispatch)]
    public interface IBaseManageEvents
    {

        [DispIdAttribute(201)]
        void BasicFeature([In] int BaseID, [In] int KeyReportMode, [In] int KeyOffTime, [In] int BackLightMode, [In] int BuzzerMode, [In] int CommitMode);

        [DispIdAttribute(202)]
        void BaseConfig([In] int BaseID, [In] int BaseChannel, [In] int KeyIDMin, [In] int KeyIDMax, [In] int RFPower);

        [DispIdAttribute(203)]
        void BaseModelInfo([In] int BaseID, [In] int HModel, [In] int HVer, [In] int SVer, [In, MarshalAs(UnmanagedType.BStr)] string HSerial);

        [DispIdAttribute(204)]
        void BaseSoftDog([In] int BaseID, [In, MarshalAs(UnmanagedType.BStr)] string UserPart1, [In, MarshalAs(UnmanagedType.BStr)] string UserPart2);

        /// <summary>
        /// Keyed by KeyID rather than BaseID, unlike the other callbacks in this interface.
        /// </summary>
        [DispIdAttribute(205)]
        void MatchStatus([In] int KeyID, [In] int HModel, [In] int HVer, [In] int SVer, [In, MarshalAs(UnmanagedType.BStr)] string HSerial);

        /// <summary>
        /// Carries a channel number with a maximum and an average RSSI value for the given base.
        /// </summary>
        [DispIdAttribute(206)]
        void ChannelEvaluate([In] int BaseID, [In] int ChannelNo, [In] int RssiMax, [In] int RssiAvg);

        [DispIdAttribute(207)]
        void BaseIPAddress([In] int BaseID, [In, MarshalAs(UnmanagedType.BStr)] string Address);

        [DispIdAttribute(208)]
        void BaseMACAddress([In] int BaseID, [In, MarshalAs(UnmanagedType.BStr)] string Address);

        [DispIdAttribute(209)]
        void BaseMatchCode([In] int BaseID, [In, MarshalAs(UnmanagedType.BStr)] string MatchCode);

        [DispIdAttribute(210)]
        void BaseAddConfig([In] int BaseID, [In] int MatchMode, [In, MarshalAs(UnmanagedType.BStr)] string BaseName);

        [DispIdAttribute(211)]
        void BaseMultichannel([In] int BaseID, [In] bool EnabledRelay, [In] bool EnabledKeypadApplyRelay, [In] int ChannelNumber, [In] int Channel1, [In] int Channel2, [In] int Channel3, [In] int Channel4);

        [DispIdAttribute(212)]
        void BaseEnabledMobileBase([In] int BaseID, [In] bool Enabled);

        [DispIdAttribute(213)]
        void BaseSubnetMask([In] int BaseID, [In, MarshalAs(UnmanagedType.BStr)] string Mask);

        [DispIdAttribute(214)]
        void BaseGatewayAddress([In] int BaseID, [In, MarshalAs(UnmanagedType.BStr)] string Address);

        /// <summary>
        /// Newer SDK: interference found on a channel, the channel changed on its own, and the
        /// model information with the versions as text.
        /// </summary>
        [DispIdAttribute(215)]
        void ChannelInterference([In] int BaseID, [In] int ChannelNo);

        [DispIdAttribute(216)]
        void ChannelAutoChange([In] int BaseID, [In] int ChannelNo);

        [DispIdAttribute(217)]
        void BaseModelInfoEx([In] int BaseID, [In] int HModel, [In, MarshalAs(UnmanagedType.BStr)] string HVer, [In, MarshalAs(UnmanagedType.BStr)] string SVer, [In, MarshalAs(UnmanagedType.BStr)] string HSerial);
    }
    /// <summary>
    /// Each delegate copies one IBaseManageEvents member's parameter list and marshaling. Keeping
    /// them in step matters because IDispatch passes event arguments by position.
    /// </summary>
    [ComVisibleAttribute(false)]
    public delegate void IBaseManageEvents_BaseAddConfigEventHandler([In] int BaseID, [In] int MatchMode, [In, MarshalAs(UnmanagedType.BStr)] string BaseName);
    [ComVisibleAttribute(false)]
    public delegate void IBaseManageEvents_BaseConfigEventHandler([In] int BaseID, [In] int BaseChannel, [In] int KeyIDMin, [In] int KeyIDMax, [In] int RFPower);
    [ComVisibleAttribute(false)]
    public delegate void IBaseManageEvents_BaseEnabledMobileBaseEventHandler([In] int BaseID, [In] bool Enabled);
    [ComVisibleAttribute(false)]
    public delegate void IBaseManageEvents_BaseGatewayAddressEventHandler([In] int BaseID, [In, MarshalAs(UnmanagedType.BStr)] string Address);
    [ComVisibleAttribute(false)]
    public delegate void IBaseManageEvents_BaseIPAddressEventHandler([In] int BaseID, [In, MarshalAs(UnmanagedType.BStr)] string Address);
    [ComVisibleAttribute(false)]
    public delegate void IBaseManageEvents_BaseMACAddressEventHandler([In] int BaseID, [In, MarshalAs(UnmanagedType.BStr)] string Address);
    [ComVisibleAttribute(false)]
    public delegate void IBaseManageEvents_BaseMatchCodeEventHandler([In] int BaseID, [In, MarshalAs(UnmanagedType.BStr)] string MatchCode);
    [ComVisibleAttribute(false)]
    public delegate void IBaseManageEvents_BaseModelInfoEventHandler([In] int BaseID, [In] int HModel, [In] int HVer, [In] int SVer, [In, MarshalAs(UnmanagedType.BStr)] string HSerial);
    /// <summary>
    /// Mirrors BaseMultichannel, including the two bools, which arrive in the default VARIANT_BOOL
    /// form.
    /// </summary>
    [ComVisibleAttribute(false)]
    public delegate void IBaseManageEvents_BaseMultichannelEventHandler([In] int BaseID, [In] bool EnabledRelay, [In] bool EnabledKeypadApplyRelay, [In] int ChannelNumber, [In] int Channel1, [In] int Channel2, [In] int Channel3, [In] int Channel4);
}
