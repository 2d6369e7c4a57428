/*
 * Gives managed code access to a COM component that reads and writes the settings of a unit chosen
 * by an integer BaseID, and the runtime forwards every extern call to the COM object that the
 * class GUID names. It receives a BaseConnection through let_BaseConnection. Every Get method
 * returns void, so no setting it reads comes back through the call itself. Match and
 * channel-evaluation sessions use paired Start and Stop methods that return BSTR strings. Strings
 * cross as BSTRs and the bool parameters as COM booleans.
 */
namespace TorteNix
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [ComImport, Guid("9DA7300B-998E-4CD2-9533-779E88CB1703"), TypeLibType((short) 2), ClassInterface((short) 0), ComSourceInterfaces("TorteNix.IBaseManageEvents\0\0")]
    public partial class BaseManageClass : IBaseManage, BaseManage, IBaseManageEvents_Event
    {
        /// <summary>
        /// GetAddConfig is declared first but carries DispId 0xdd, between SetAddConfig (0xdc) and
        /// SetMultichannel (0xde). Callers that bind by dispatch ID see this number, not the
        /// declaration order, so moving the line is harmless but editing the value is not.
        /// </summary>
        [DispId(0xdd), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void GetAddConfig([In] int BaseID);
        [DispId(0xc9), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void let_BaseConnection([In, MarshalAs(UnmanagedType.Interface)] BaseConnection Value);
        [DispId(0xca), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void GetBasicFeature([In] int BaseID);
        /// <summary>
        /// All five settings are plain ints, and this wrapper passes them on unchecked, so the COM
        /// side decides which values are valid.
        /// </summary>
        [DispId(0xcb), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void SetBasicFeature([In] int BaseID, [In] int KeyReportMode, [In] int KeyOffTime, [In] int BackLightMode, [In] int BuzzerMode, [In] int CommitMode);
        [DispId(0xcc), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void GetConfig([In] int BaseID);
        /// <summary>
        /// BaseNewID travels beside BaseID, so the unit is addressed by its current ID in the same
        /// call that supplies a new one. KeyIDMin and KeyIDMax are sent as given, with no check
        /// here on their order.
        /// </summary>
        [DispId(0xcd), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void SetConfig([In] int BaseID, [In] int BaseNewID, [In] int BaseChannel, [In] int KeyIDMin, [In] int KeyIDMax, [In] int RFPower);
        [DispId(0xce), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void GetModelInfo([In] int BaseID);
        /// <summary>
        /// StartMatch pairs with StopMatch, which takes no BaseID. The BSTR result becomes a
        /// managed string, and a null BSTR becomes null.
        /// </summary>
        [return: MarshalAs(UnmanagedType.BStr)]
        [DispId(0xcf), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern string StartMatch([In] int BaseID);
        [return: MarshalAs(UnmanagedType.BStr)]
        [DispId(0xd0), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern string StopMatch();
        /// <summary>
        /// The password goes over as a plain BSTR. Because the method returns void, whatever it
        /// reads does not come back from this call.
        /// </summary>
        [DispId(0xd1), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void GetSoftDog([In] int BaseID, [In, MarshalAs(UnmanagedType.BStr)] string Password);
        /// <summary>
        /// SetSoftDog sends the same kind of password together with two user strings, and each is
        /// marshaled to its own BSTR.
        /// </summary>
        [DispId(0xd2), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void SetSoftDog([In] int BaseID, [In, MarshalAs(UnmanagedType.BStr)] string Password, [In, MarshalAs(UnmanagedType.BStr)] string UserPart1, [In, MarshalAs(UnmanagedType.BStr)] string UserPart2);
        /// <summary>
        /// This pairs with StopChannelEvaluate, which also takes no BaseID. Both return BSTRs just
        /// as the match pair does.
        /// </summary>
        [return: MarshalAs(UnmanagedType.BStr)]
        [DispId(0xd3), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern string StartChannelEvaluate([In] int BaseID);
        [return: MarshalAs(UnmanagedType.BStr)]
        [DispId(0xd4), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern string StopChannelEvaluate();
        [DispId(0xd5), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void GetIPAddress([In] int BaseID);
        /// <summary>
        /// Addresses are passed as strings, and this wrapper does no parsing or validation of them.
        /// The same holds for SetMACAddress, SetSubnetMask and SetGatewayAddress.
        /// </summary>
        [DispId(0xd6), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void SetIPAddress([In] int BaseID, [In, MarshalAs(UnmanagedType.BStr)] string Address);
        [DispId(0xd7), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void GetMACAddress([In] int BaseID);
        [DispId(0xd8), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void SetMACAddress([In] int BaseID, [In, MarshalAs(UnmanagedType.BStr)] string Address);
        [DispId(0xd9), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void SetBaseMatchCode([In] int BaseID, [In, MarshalAs(UnmanagedType.BStr)] string MatchCode);
        [DispId(0xda), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void GetBaseMatchCode([In] int BaseID);
        /// <summary>
        /// Model and version numbers are sent as ints and the serial as a BSTR, all in a single
        /// call.
        /// </summary>
        [DispId(0xdb), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void SetModelInfo([In] int BaseID, [In] int HModel, [In] int HVer, [In] int SVer, [In, MarshalAs(UnmanagedType.BStr)] string HSerial);
        [DispId(0xdc), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void SetAddConfig([In] int BaseID, [In] int MatchMode, [In, MarshalAs(UnmanagedType.BStr)] string BaseName);
        /// <summary>
        /// Both bools marshal as VARIANT_BOOL by default. All four channel slots are always passed,
        /// whatever ChannelNumber says.
        /// </summary>
        [DispId(0xde), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void SetMultichannel([In] int BaseID, [In] bool EnabledRelay, [In] bool EnabledKeypadApplyRelay, [In] int ChannelNumber, [In] int Channel1, [In] int Channel2, [In] int Channel3, [In] int Channel4);
        [DispId(0xdf), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void GetMultichannel([In] int BaseID);
        /// <summary>
        /// Enabled is another VARIANT_BOOL. GetEnabledMobileBase, like the other getters, returns
        /// nothing directly.
        /// </summary>
        [DispId(0xe0), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void SetEnabledMobileBase([In] int BaseID, [In] bool Enabled);
        [DispId(0xe1), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void GetEnabledMobileBase([In] int BaseID);
        [DispId(0xe2), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void GetSubnetMask([In] int BaseID);
        [DispId(0xe3), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void SetSubnetMask([In] int BaseID, [In, MarshalAs(UnmanagedType.BStr)] string Mask);
        [DispId(0xe4), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void GetGatewayAddress([In] int BaseID);
        /// <summary>
        /// At 0xe5, SetGatewayAddress has the highest DispId in the class, and any new member needs
        /// an ID that the component itself defines.
        /// </summary>
        [DispId(0xe5), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void SetGatewayAddress([In] int BaseID, [In, MarshalAs(UnmanagedType.BStr)] string Address);
    }
}
