' Declares the COM interop types that let managed code receive events from a COM component. Each
' dispatch source interface (IHardwareMonitorEvents, IKeypadManageEvents) lists methods by DispId
' that the component calls. A matching _Event interface, tied to its source by ComEventInterface,
' exposes those calls as .NET events. The delegate types carry each event's arguments.
' TypeIdentifier marks every type for type equivalence, so copies with the same scope GUID and
' name in other assemblies count as one type.
Imports NorroDex
Imports System.Runtime.CompilerServices
Imports System.Runtime.InteropServices

Namespace Global.TorteNix

''' <summary>
''' Each parameter is input-only and arrives as a plain Integer from the event's arguments, six per
''' BasicFeature event.
''' </summary>
<TypeIdentifier("86c88bbe-85ae-4f48-bf2e-9e1ff519eb0e", "TorteNix.IBaseManageEvents_BasicFeatureEventHandler")>
Public Delegate Sub IBaseManageEvents_BasicFeatureEventHandler(<[In]> BaseID As Integer, <[In]> KeyReportMode As Integer, <[In]> KeyOffTime As Integer, <[In]> BackLightMode As Integer, <[In]> BuzzerMode As Integer, <[In]> CommitMode As Integer)

<TypeIdentifier("86c88bbe-85ae-4f48-bf2e-9e1ff519eb0e", "TorteNix.IBaseManageEvents_ChannelAutoChangeEventHandler")>
Public Delegate Sub IBaseManageEvents_ChannelAutoChangeEventHandler(<[In]> BaseID As Integer, <[In]> ChannelNo As Integer)

<TypeIdentifier("86c88bbe-85ae-4f48-bf2e-9e1ff519eb0e", "TorteNix.IBaseManageEvents_ChannelInterferenceEventHandler")>
Public Delegate Sub IBaseManageEvents_ChannelInterferenceEventHandler(<[In]> BaseID As Integer, <[In]> ChannelNo As Integer)

''' <summary>
''' ComEventInterface binds this interface to the IBaseManageEvents source. Adding or removing a
''' handler here subscribes or unsubscribes through that source's connection point, so event names
''' must match the source's method names.
''' </summary>
<ComImport()>
<ComEventInterface(GetType(IBaseManageEvents), GetType(IBaseManageEvents))>
<TypeIdentifier("86c88bbe-85ae-4f48-bf2e-9e1ff519eb0e", "TorteNix.IBaseManageEvents_Event")>
Public Interface IBaseManageEvents_Event
    ''' <summary>
    ''' Each event's delegate must mirror the parameter list of the same-named source method,
    ''' because arguments are passed straight through to the handler.
    ''' </summary>
    Event BasicFeature As IBaseManageEvents_BasicFeatureEventHandler
    Event BaseConfig As IBaseManageEvents_BaseConfigEventHandler
    Event BaseModelInfo As IBaseManageEvents_BaseModelInfoEventHandler
    Event MatchStatus As IBaseManageEvents_MatchStatusEventHandler
    Event BaseIPAddress As IBaseManageEvents_BaseIPAddressEventHandler
    Event BaseAddConfig As IBaseManageEvents_BaseAddConfigEventHandler
    Event BaseSubnetMask As IBaseManageEvents_BaseSubnetMaskEventHandler
    Event BaseGatewayAddress As IBaseManageEvents_BaseGatewayAddressEventHandler
    Event ChannelInterference As IBaseManageEvents_ChannelInterferenceEventHandler
    Event ChannelAutoChange As IBaseManageEvents_ChannelAutoChangeEventHandler
    Event BaseModelInfoEx As IBaseManageEvents_BaseModelInfoExEventHandler
End Interface

''' <summary>
''' HSerial is marshaled as a BSTR and reaches the handler as a managed String.
''' </summary>
<TypeIdentifier("86c88bbe-85ae-4f48-bf2e-9e1ff519eb0e", "TorteNix.IBaseManageEvents_MatchStatusEventHandler")>
Public Delegate Sub IBaseManageEvents_MatchStatusEventHandler(<[In]> KeyID As Integer, <[In]> HModel As Integer, <[In]> HVer As Integer, <[In]> SVer As Integer, <[In], MarshalAs(UnmanagedType.BStr)> HSerial As String)

''' <summary>
''' The Guid identifies the source interface. Because it is dispatch-only, the component invokes
''' members through IDispatch by DispId rather than by vtable position.
''' </summary>
<ComImport()>
<Guid("DED4F2D7-C8C2-43AB-91AC-7264DE5058AE")>
<InterfaceType(ComInterfaceType.InterfaceIsIDispatch)>
<TypeIdentifier()>
Public Interface IHardwareMonitorEvents
    ''' <summary>
    ''' DispId 201 is the identifier the component invokes for this event. InternalCall means the
    ''' method has no managed body.
    ''' </summary>
    <MethodImpl(MethodImplOptions.InternalCall)>
    <DispId(201)>
    Sub KeyStatus(<[In], MarshalAs(UnmanagedType.BStr)> ByVal BaseTag As String, <[In]> ByVal KeyID As Integer, <[In]> ByVal InputStatus As Integer, <[In]> ByVal ChargeStatus As Integer, <[In]> ByVal BatteryVoltage As Double, <[In]> ByVal RfIntensity As Integer)
End Interface

''' <summary>
''' Managed event view of IHardwareMonitorEvents, whose single KeyStatus method becomes the
''' KeyStatus event.
''' </summary>
<ComImport()>
<ComEventInterface(GetType(IHardwareMonitorEvents), GetType(IHardwareMonitorEvents))>
<TypeIdentifier("86c88bbe-85ae-4f48-bf2e-9e1ff519eb0e", "TorteNix.IHardwareMonitorEvents_Event")>
Public Interface IHardwareMonitorEvents_Event
    Event KeyStatus As IHardwareMonitorEvents_KeyStatusEventHandler
End Interface

''' <summary>
''' The parameter list matches KeyStatus in the source interface exactly, including the BSTR BaseTag
''' and the Double BatteryVoltage.
''' </summary>
<TypeIdentifier("86c88bbe-85ae-4f48-bf2e-9e1ff519eb0e", "TorteNix.IHardwareMonitorEvents_KeyStatusEventHandler")>
Public Delegate Sub IHardwareMonitorEvents_KeyStatusEventHandler(<[In], MarshalAs(UnmanagedType.BStr)> BaseTag As String, <[In]> KeyID As Integer, <[In]> InputStatus As Integer, <[In]> ChargeStatus As Integer, <[In]> BatteryVoltage As Double, <[In]> RfIntensity As Integer)

<ComImport()>
<InterfaceType(ComInterfaceType.InterfaceIsIDispatch)>
<Guid("2C62580F-1005-4DBB-9B73-FF3CD5CE7A73")>
<TypeIdentifier()>
Public Interface IKeypadManageEvents
    ''' <summary>
    ''' DispIds are scoped per interface, so 201 here does not clash with 201 in
    ''' IHardwareMonitorEvents.
    ''' </summary>
    <MethodImpl(MethodImplOptions.InternalCall)>
    <DispId(201)>
    Sub KeyConfig(<[In]> KeyID As Integer, <[In]> OffTime As Integer)
    <MethodImpl(MethodImplOptions.InternalCall)>
    <DispId(202)>
    Sub KeyModelInfo(<[In]> KeyID As Integer, <[In]> HModel As Integer, <[In]> HVer As Integer, <[In]> SVer As Integer, <[In], MarshalAs(UnmanagedType.BStr)> HSerial As String)
End Interface

''' <summary>
''' Pairs with IKeypadManageEvents, mapping DispIds 201 and 202 to the KeyConfig and KeyModelInfo
''' events.
''' </summary>
<ComImport()>
<ComEventInterface(GetType(IKeypadManageEvents), GetType(IKeypadManageEvents))>
<TypeIdentifier("86c88bbe-85ae-4f48-bf2e-9e1ff519eb0e", "TorteNix.IKeypadManageEvents_Event")>
Public Interface IKeypadManageEvents_Event
    Event KeyConfig As IKeypadManageEvents_KeyConfigEventHandler
    Event KeyModelInfo As IKeypadManageEvents_KeyModelInfoEventHandler
End Interface

<TypeIdentifier("86c88bbe-85ae-4f48-bf2e-9e1ff519eb0e", "TorteNix.IKeypadManageEvents_KeyConfigEventHandler")>
Public Delegate Sub IKeypadManageEvents_KeyConfigEventHandler(<[In]> KeyID As Integer, <[In]> OffTime As Integer)

''' <summary>
''' Same shape as the MatchStatus delegate, with KeyID in place of a base identifier.
''' </summary>
<TypeIdentifier("86c88bbe-85ae-4f48-bf2e-9e1ff519eb0e", "TorteNix.IKeypadManageEvents_KeyModelInfoEventHandler")>
Public Delegate Sub IKeypadManageEvents_KeyModelInfoEventHandler(<[In]> KeyID As Integer, <[In]> HModel As Integer, <[In]> HVer As Integer, <[In]> SVer As Integer, <[In], MarshalAs(UnmanagedType.BStr)> HSerial As String)

End Namespace
