// The parts of the TorteNix interop assembly that the decompiled slices lack: the class interfaces,
// the coclass interfaces, the event source interfaces, their _Event interfaces and delegates, and the
// event accessors and Finalize of the event providers. Written from the coclasses, sink helpers and
// event providers of this folder. Interface GUIDs that no file of this folder names are made up from
// the type library GUID and the type name.
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace TorteNix
{
    /// <summary>
    /// Declares the managed side of a COM type library. Each coclass interface pairs a dual class
    /// interface, which is called through its vtable, with an _Event interface whose events are
    /// reached through the provider type named in [ComEventInterface]. Constructing a coclass
    /// interface with new creates the class named in its [CoClass] attribute. Each source interface
    /// is dispatch-only: the server fires its members by DispId into a sink, and a delegate of
    /// matching shape carries them to managed handlers. Each provider's explicit event accessors
    /// forward to its add_ and remove_ methods. Where a provider has Finalize, it unadvises each
    /// sink cookie and then releases the connection point, all under a lock, and then clears both
    /// fields, so a second call returns at once.
    /// </summary>
    [ComImport, Guid("CF948D43-3383-4458-9B01-31F3F72C1FA2"), CoClass(typeof(AvoidItemsDownloadClass))]
    public interface AvoidItemsDownload : IAvoidItemsDownload, IAvoidItemsDownloadEvents_Event
    {
    }
    /// <summary>
    /// The coclass interface adds no members of its own. Its [CoClass] attribute lets new
    /// BaseConnection() create BaseConnectionClass, and the instance that results is what the
    /// let_BaseConnection members of the other class interfaces take as their argument.
    /// </summary>
    [ComImport, Guid("B0D1F8FE-1787-49F0-905D-6CB8F0AF0B96"), CoClass(typeof(BaseConnectionClass))]
    public interface BaseConnection : IBaseConnection, IBaseConnectionEvents_Event
    {
    }
    /// <summary>
    /// Merges IBaseManage with IBaseManageEvents_Event, so one reference both calls the
    /// device-manage methods and subscribes to the seventeen events listed in that _Event
    /// interface.
    /// </summary>
    [ComImport, Guid("4E418CE8-7451-4FCF-B73E-19F1FEF21089"), CoClass(typeof(BaseManageClass))]
    public interface BaseManage : IBaseManage, IBaseManageEvents_Event
    {
    }
    [ComImport, Guid("F51DE6A4-9036-5C8C-A813-B58CEFA15EC4"), TypeLibType((short)(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable))]
    public partial interface IBatchEvaluation
    {
        /// <summary>
        /// 0xc9 is 201, the same DispId that every let_BaseConnection in this file carries.
        /// Late-bound callers reach the property put by this id, while early-bound C# calls reach
        /// it by its vtable position. The argument is marshaled as an interface pointer, so passing
        /// the object returned by new BaseConnection() hands over its underlying COM pointer rather
        /// than a copy.
        /// </summary>
        [DispId(0xc9), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void let_BaseConnection([In, MarshalAs(UnmanagedType.Interface)] BaseConnection Value);
        /// <summary>
        /// 0xd3 is 211. DataBuf is marshaled as a VARIANT built from its runtime type: an int
        /// becomes VT_I4, a byte[] becomes a SAFEARRAY of VT_UI1, and null becomes VT_EMPTY. KeyIDs
        /// travels as a BSTR that the marshaler allocates and frees after the call.
        /// </summary>
        [return: MarshalAs(UnmanagedType.BStr)]
        [DispId(0xd3), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        string StartDownloadItems([In, MarshalAs(UnmanagedType.BStr)] string KeyIDs, [In, MarshalAs(UnmanagedType.Struct)] object DataBuf);
        /// <summary>
        /// 0xd4 is 212. The parameter list matches StartDownloadItems, so the two methods differ
        /// only in the DispId and the vtable slot they are dispatched to. The returned BSTR is
        /// converted to a string and freed by the marshaler, and a null BSTR comes back as null.
        /// </summary>
        [return: MarshalAs(UnmanagedType.BStr)]
        [DispId(0xd4), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        string StartDownloadRandomItems([In, MarshalAs(UnmanagedType.BStr)] string KeyIDs, [In, MarshalAs(UnmanagedType.Struct)] object DataBuf);
        /// <summary>
        /// 0xd5 is 213. The method takes nothing and returns nothing, so the only way for the
        /// caller to see a failure is an HRESULT, which the runtime turns into a COMException.
        /// </summary>
        [DispId(0xd5), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void StopDownload();
        /// <summary>
        /// 0xd6 is 214. Here the MethodImpl attribute comes before DispId. Attribute order has no
        /// effect, and the vtable slot depends only on where the member stands among the
        /// declarations.
        /// </summary>
        [return: MarshalAs(UnmanagedType.BStr)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0xd6)]
        string Start();
        /// <summary>
        /// 0xd7 is 215. A failing HRESULT surfaces as an exception rather than through the returned
        /// string, because the signature is not marked PreserveSig.
        /// </summary>
        [return: MarshalAs(UnmanagedType.BStr)]
        [DispId(0xd7), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        string Stop();
        /// <summary>
        /// 0xd8 is 216, the highest id here, yet this member sits last. Moving it among its
        /// siblings would change its vtable slot while leaving its DispId the same, so early-bound
        /// calls would reach a different native method.
        /// </summary>
        [return: MarshalAs(UnmanagedType.BStr)]
        [DispId(0xd8), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        string StartDownloadRules([In, MarshalAs(UnmanagedType.BStr)] string KeyIDs, [In, MarshalAs(UnmanagedType.Struct)] object DataBuf);
    }
    /// <summary>
    /// Shares its GUID with IBatchEvaluation, so casting the COM object to BatchEvaluation asks the
    /// server for the same IID. The _Event base adds the KeyStatus and DataDownload events.
    /// </summary>
    [ComImport, Guid("F51DE6A4-9036-5C8C-A813-B58CEFA15EC4"), CoClass(typeof(BatchEvaluationClass))]
    public interface BatchEvaluation : IBatchEvaluation, IBatchEvaluationEvents_Event
    {
    }
    [ComImport, Guid("670E2368-D8B0-5EC6-B178-82A101DC276F"), TypeLibType((short)(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable))]
    public partial interface IBatchScore
    {
        /// <summary>
        /// 0xc9 is 201. It is declared first here, as in every class interface of this file, which
        /// puts it in the first slot after the seven IUnknown and IDispatch slots of a dual
        /// interface.
        /// </summary>
        [DispId(0xc9), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void let_BaseConnection([In, MarshalAs(UnmanagedType.Interface)] BaseConnection Value);
        /// <summary>
        /// 0xd1 is 209. The same method name has id 211 in IBatchEvaluation and 212 in IBatchVote,
        /// so DispIds are per interface and must never be copied between them.
        /// </summary>
        [return: MarshalAs(UnmanagedType.BStr)]
        [DispId(0xd1), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        string StartDownloadItems([In, MarshalAs(UnmanagedType.BStr)] string KeyIDs, [In, MarshalAs(UnmanagedType.Struct)] object DataBuf);
        /// <summary>
        /// 0xd2 is 210. Both inputs are [In] only, so nothing the server writes into the BSTR or
        /// the VARIANT is copied back into the managed arguments.
        /// </summary>
        [return: MarshalAs(UnmanagedType.BStr)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0xd2)]
        string StartDownloadRandomItems([In, MarshalAs(UnmanagedType.BStr)] string KeyIDs, [In, MarshalAs(UnmanagedType.Struct)] object DataBuf);
        /// <summary>
        /// 0xd3 is 211. In this interface StartDownloadRules comes right after the two item
        /// downloads, whereas IBatchEvaluation declares it last. Each interface's own declaration
        /// order is what fixes the slots.
        /// </summary>
        [return: MarshalAs(UnmanagedType.BStr)]
        [DispId(0xd3), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        string StartDownloadRules([In, MarshalAs(UnmanagedType.BStr)] string KeyIDs, [In, MarshalAs(UnmanagedType.Struct)] object DataBuf);
        /// <summary>
        /// 0xd4 is 212. Its position before Start and Stop matters for vtable dispatch, even though
        /// the names suggest no order of calls.
        /// </summary>
        [DispId(0xd4), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void StopDownload();
        /// <summary>
        /// 0xd5 is 213. It takes no arguments and returns the server's BSTR as a string. A null
        /// BSTR arrives as null, not as an empty string.
        /// </summary>
        [return: MarshalAs(UnmanagedType.BStr)]
        [DispId(0xd5), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        string Start();
        /// <summary>
        /// 0xd6 is 214, the last member of IBatchScore.
        /// </summary>
        [return: MarshalAs(UnmanagedType.BStr)]
        [DispId(0xd6), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        string Stop();
    }
    /// <summary>
    /// Shares its GUID with IBatchScore, so a cast of the COM object to this type queries for the
    /// same IID. [CoClass] maps new BatchScore() to BatchScoreClass.
    /// </summary>
    [ComImport, Guid("670E2368-D8B0-5EC6-B178-82A101DC276F"), CoClass(typeof(BatchScoreClass))]
    public interface BatchScore : IBatchScore, IBatchScoreEvents_Event
    {
    }
    [ComImport, Guid("35D978DF-4435-53C0-8590-FFBC5B615AFB"), TypeLibType((short)(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable))]
    public partial interface IBatchVote
    {
        /// <summary>
        /// 0xc9 is 201. The BaseConnection argument is passed as an interface pointer, and a null
        /// reference becomes a null pointer.
        /// </summary>
        [DispId(0xc9), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void let_BaseConnection([In, MarshalAs(UnmanagedType.Interface)] BaseConnection Value);
        /// <summary>
        /// 0xd4 is 212. IBatchVote has no StartDownloadRules, so its ids run 212 to 216 for the
        /// five members after the put, with none skipped.
        /// </summary>
        [return: MarshalAs(UnmanagedType.BStr)]
        [DispId(0xd4), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        string StartDownloadItems([In, MarshalAs(UnmanagedType.BStr)] string KeyIDs, [In, MarshalAs(UnmanagedType.Struct)] object DataBuf);
        /// <summary>
        /// 0xd5 is 213. Here MethodImpl precedes DispId, which only changes the listing, not the
        /// metadata the runtime reads.
        /// </summary>
        [return: MarshalAs(UnmanagedType.BStr)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0xd5)]
        string StartDownloadRandomItems([In, MarshalAs(UnmanagedType.BStr)] string KeyIDs, [In, MarshalAs(UnmanagedType.Struct)] object DataBuf);
        /// <summary>
        /// 0xd6 is 214. It returns nothing, so any failure from the server reaches the caller only
        /// as a thrown COMException.
        /// </summary>
        [DispId(0xd6), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void StopDownload();
        /// <summary>
        /// 0xd7 is 215. Compare IBatchEvaluation, where Start is 214: the same name maps to a
        /// different id in each interface.
        /// </summary>
        [return: MarshalAs(UnmanagedType.BStr)]
        [DispId(0xd7), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        string Start();
        /// <summary>
        /// 0xd8 is 216. The BSTR result is freed by the marshaler once it has been converted to a
        /// string.
        /// </summary>
        [return: MarshalAs(UnmanagedType.BStr)]
        [DispId(0xd8), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        string Stop();
    }
    /// <summary>
    /// Shares its GUID with IBatchVote. [CoClass] lets new BatchVote() create BatchVoteClass, and
    /// the _Event base supplies the KeyStatus and DataDownload events.
    /// </summary>
    [ComImport, Guid("35D978DF-4435-53C0-8590-FFBC5B615AFB"), CoClass(typeof(BatchVoteClass))]
    public interface BatchVote : IBatchVote, IBatchVoteEvents_Event
    {
    }
    [ComImport, Guid("4B0BA970-7984-50D1-9A68-8F73E65A90E5"), TypeLibType((short)(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable))]
    public partial interface IBusinessResearch
    {
        /// <summary>
        /// From here on the DispIds are written in decimal. 201 is the 0xc9 used above, and
        /// SpecialName marks the put as a property accessor rather than a plain method.
        /// </summary>
        [System.Runtime.InteropServices.DispId(201)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.CompilerServices.SpecialName()]
        void let_BaseConnection([System.Runtime.InteropServices.In()][System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] TorteNix.BaseConnection Value);
        /// <summary>
        /// DispId 207. Ids 202 to 206 do not appear in this interface, yet its vtable still has no
        /// gap, since slots follow declaration order rather than ids.
        /// </summary>
        [System.Runtime.InteropServices.DispId(207)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
        string StartDownloadItems([System.Runtime.InteropServices.In()][System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string KeyIDs, [System.Runtime.InteropServices.In()][System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object DataBuf);
        /// <summary>
        /// DispId 208. It takes the same BSTR and VARIANT arguments as StartDownloadItems, so a
        /// byte[] passed as DataBuf becomes a SAFEARRAY of VT_UI1.
        /// </summary>
        [System.Runtime.InteropServices.DispId(208)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
        string StartDownloadRandomItems([System.Runtime.InteropServices.In()][System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string KeyIDs, [System.Runtime.InteropServices.In()][System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object DataBuf);
        /// <summary>
        /// DispId 209. This put has no parameters and no result, and it is declared between the
        /// download starts and Start.
        /// </summary>
        [System.Runtime.InteropServices.DispId(209)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void StopDownload();
        /// <summary>
        /// DispId 213. The jump from 209 to 213 matters only to late-bound callers, because the
        /// vtable position follows directly after StopDownload.
        /// </summary>
        [System.Runtime.InteropServices.DispId(213)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
        string Start();
        /// <summary>
        /// DispId 214, the final member. Its BSTR result is marshaled back to a string, and a null
        /// BSTR becomes null.
        /// </summary>
        [System.Runtime.InteropServices.DispId(214)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
        string Stop();
    }
    /// <summary>
    /// Shares its GUID with IBusinessResearch. [CoClass] maps new BusinessResearch() to
    /// BusinessResearchClass.
    /// </summary>
    [ComImport, Guid("4B0BA970-7984-50D1-9A68-8F73E65A90E5"), CoClass(typeof(BusinessResearchClass))]
    public interface BusinessResearch : IBusinessResearch, IBusinessResearchEvents_Event
    {
    }
    [ComImport, Guid("67E783CC-F1DC-5BB2-88F4-78499B41877E"), TypeLibType((short)(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable))]
    public partial interface IChoices
    {
        /// <summary>
        /// DispId 201. The method is declared with fully qualified attribute names, which produce
        /// the same metadata as the short forms used elsewhere in the file.
        /// </summary>
        [System.Runtime.InteropServices.DispId(201)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.CompilerServices.SpecialName()]
        void let_BaseConnection([System.Runtime.InteropServices.In()][System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] TorteNix.BaseConnection Value);
        /// <summary>
        /// DispId 202. IChoices has only the put, Start and Stop, so these three members take the
        /// first three slots after IDispatch.
        /// </summary>
        [System.Runtime.InteropServices.DispId(202)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
        string Start();
        /// <summary>
        /// DispId 203. It returns the server's BSTR as a string, and a failing HRESULT becomes a
        /// COMException.
        /// </summary>
        [System.Runtime.InteropServices.DispId(203)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
        string Stop();
    }
    /// <summary>
    /// Shares its GUID with IChoices. The _Event base brings the KeyStatus and KeyStatusSN events.
    /// </summary>
    [ComImport, Guid("67E783CC-F1DC-5BB2-88F4-78499B41877E"), CoClass(typeof(ChoicesClass))]
    public interface Choices : IChoices, IChoicesEvents_Event
    {
    }
    [ComImport, Guid("523BC1D9-7D73-5189-958D-3C2C0FC93B8A"), TypeLibType((short)(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable))]
    public partial interface ICloze
    {
        /// <summary>
        /// DispId 201, the same id as in every other class interface of this file.
        /// </summary>
        [System.Runtime.InteropServices.DispId(201)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.CompilerServices.SpecialName()]
        void let_BaseConnection([System.Runtime.InteropServices.In()][System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] TorteNix.BaseConnection Value);
        /// <summary>
        /// DispId 203. No 202 is declared here, and that gap has no effect on early-bound calls,
        /// which go by slot.
        /// </summary>
        [System.Runtime.InteropServices.DispId(203)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
        string Start();
        /// <summary>
        /// DispId 204, the last slot of ICloze.
        /// </summary>
        [System.Runtime.InteropServices.DispId(204)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
        string Stop();
    }
    /// <summary>
    /// Shares its GUID with ICloze. Its _Event base has the single KeyStatus event.
    /// </summary>
    [ComImport, Guid("523BC1D9-7D73-5189-958D-3C2C0FC93B8A"), CoClass(typeof(ClozeClass))]
    public interface Cloze : ICloze, IClozeEvents_Event
    {
    }
    [ComImport, Guid("739219B7-02C0-518F-B5FE-BBE55E306A63"), TypeLibType((short)(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable))]
    public partial interface IDataCapture
    {
        /// <summary>
        /// DispId 201. The put takes the BaseConnection as an interface pointer.
        /// </summary>
        [System.Runtime.InteropServices.DispId(201)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.CompilerServices.SpecialName()]
        void let_BaseConnection([System.Runtime.InteropServices.In()][System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] TorteNix.BaseConnection Value);
        /// <summary>
        /// DispId 202. The int KeyID is passed by value as a 32-bit integer and is neither widened
        /// nor checked on the way.
        /// </summary>
        [System.Runtime.InteropServices.DispId(202)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void ResetCapture([System.Runtime.InteropServices.In()] int KeyID);
        /// <summary>
        /// DispId 203. It takes the same single KeyID argument as ResetCapture, so swapping the two
        /// declarations would silently exchange which native method each name calls.
        /// </summary>
        [System.Runtime.InteropServices.DispId(203)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void SetDirectTransfer([System.Runtime.InteropServices.In()] int KeyID);
        /// <summary>
        /// DispId 204. The two ints are passed in declaration order, KeyID first and then Interval.
        /// </summary>
        [System.Runtime.InteropServices.DispId(204)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void SetTimeTransfer([System.Runtime.InteropServices.In()] int KeyID, [System.Runtime.InteropServices.In()] int Interval);
    }
    /// <summary>
    /// Shares its GUID with IDataCapture. Its _Event base has the ResetCaptureStatus,
    /// DirectTransfer and TimeTransfer events.
    /// </summary>
    [ComImport, Guid("739219B7-02C0-518F-B5FE-BBE55E306A63"), CoClass(typeof(DataCaptureClass))]
    public interface DataCapture : IDataCapture, IDataCaptureEvents_Event
    {
    }
    [ComImport, Guid("F34A4019-C81E-5A2F-ADE0-676CC093446F"), TypeLibType((short)(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable))]
    public partial interface IDeskBrand
    {
        /// <summary>
        /// DispId 201. The argument is marshaled as an interface pointer, and the reference the
        /// caller holds is not changed.
        /// </summary>
        [System.Runtime.InteropServices.DispId(201)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.CompilerServices.SpecialName()]
        void let_BaseConnection([System.Runtime.InteropServices.In()][System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] TorteNix.BaseConnection Value);
        /// <summary>
        /// DispId 202. Three ints precede LampStatus, which travels as a BSTR that the marshaler
        /// allocates for the call and frees afterwards.
        /// </summary>
        [System.Runtime.InteropServices.DispId(202)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void LampSetConfig([System.Runtime.InteropServices.In()] int KeyID, [System.Runtime.InteropServices.In()] int Mode, [System.Runtime.InteropServices.In()] int Mode1, [System.Runtime.InteropServices.In()][System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string LampStatus);
        /// <summary>
        /// DispId 203. It returns nothing. The events of IDeskBrandEvents include LampConfig, but
        /// nothing shown here ties that event to this call.
        /// </summary>
        [System.Runtime.InteropServices.DispId(203)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void LampGetConfig([System.Runtime.InteropServices.In()] int KeyID);
        /// <summary>
        /// DispId 204. Its parameter list matches LampSetConfig exactly, so only the slot and the
        /// id distinguish the two methods.
        /// </summary>
        [System.Runtime.InteropServices.DispId(204)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void LampSwitch([System.Runtime.InteropServices.In()] int KeyID, [System.Runtime.InteropServices.In()] int Mode, [System.Runtime.InteropServices.In()] int Mode1, [System.Runtime.InteropServices.In()][System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string LampStatus);
        /// <summary>
        /// DispId 205. It takes a single KeyID, passed as a 32-bit int.
        /// </summary>
        [System.Runtime.InteropServices.DispId(205)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void LampSwitchConfig([System.Runtime.InteropServices.In()] int KeyID);
        /// <summary>
        /// DispId 206. This is the only member here whose first argument is KeyLamps rather than
        /// KeyID; LampStatus is again a BSTR.
        /// </summary>
        [System.Runtime.InteropServices.DispId(206)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void LampSwitchZone([System.Runtime.InteropServices.In()] int KeyLamps, [System.Runtime.InteropServices.In()] int Zone, [System.Runtime.InteropServices.In()][System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string LampStatus);
        /// <summary>
        /// DispId 207. The two ints are passed by value, in order.
        /// </summary>
        [System.Runtime.InteropServices.DispId(207)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void LampSyncKey([System.Runtime.InteropServices.In()] int KeyID, [System.Runtime.InteropServices.In()] int SyncMode);
        /// <summary>
        /// DispId 211. Ids 208 to 210 are absent, but SetTime still occupies the slot right after
        /// LampSyncKey.
        /// </summary>
        [System.Runtime.InteropServices.DispId(211)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void SetTime([System.Runtime.InteropServices.In()] int KeyID, [System.Runtime.InteropServices.In()] int TimeMode, [System.Runtime.InteropServices.In()] int ShowMode, [System.Runtime.InteropServices.In()] int ShowFormat, [System.Runtime.InteropServices.In()] int TimeLimit);
        /// <summary>
        /// DispId 212. It takes six arguments: ints and two BSTRs interleaved. The marshaler
        /// converts each string separately, and a null string becomes a null BSTR.
        /// </summary>
        [System.Runtime.InteropServices.DispId(212)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void SetScore([System.Runtime.InteropServices.In()] int KeyID, [System.Runtime.InteropServices.In()] int ScoreMode, [System.Runtime.InteropServices.In()] int ShowMode, [System.Runtime.InteropServices.In()][System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string Score, [System.Runtime.InteropServices.In()] int FlashLED, [System.Runtime.InteropServices.In()][System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string LEDSwitch);
    }
    /// <summary>
    /// Shares its GUID with IDeskBrand. The _Event base adds the four lamp, time and score status
    /// events.
    /// </summary>
    [ComImport, Guid("F34A4019-C81E-5A2F-ADE0-676CC093446F"), CoClass(typeof(DeskBrandClass))]
    public interface DeskBrand : IDeskBrand, IDeskBrandEvents_Event
    {
    }
    [ComImport, Guid("39700465-D1B1-5FEF-8865-8E898AC3117F"), TypeLibType((short)(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable))]
    public partial interface IElection
    {
        /// <summary>
        /// DispId 201. SpecialName marks this as the property accessor.
        /// </summary>
        [System.Runtime.InteropServices.DispId(201)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.CompilerServices.SpecialName()]
        void let_BaseConnection([System.Runtime.InteropServices.In()][System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] TorteNix.BaseConnection Value);
        /// <summary>
        /// DispId 210. DataBuf is converted to a VARIANT by its runtime type, and KeyIDs is passed
        /// as a BSTR.
        /// </summary>
        [System.Runtime.InteropServices.DispId(210)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
        string StartDownloadItems([System.Runtime.InteropServices.In()][System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string KeyIDs, [System.Runtime.InteropServices.In()][System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object DataBuf);
        /// <summary>
        /// DispId 211. It takes the same argument pair as StartDownloadItems and returns a BSTR
        /// result.
        /// </summary>
        [System.Runtime.InteropServices.DispId(211)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
        string StartDownloadRandomItems([System.Runtime.InteropServices.In()][System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string KeyIDs, [System.Runtime.InteropServices.In()][System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object DataBuf);
        /// <summary>
        /// DispId 212. In IElection, Start and Stop are declared before StopDownload, unlike
        /// IBatchEvaluation, and the slots follow that order.
        /// </summary>
        [System.Runtime.InteropServices.DispId(212)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
        string Start();
        /// <summary>
        /// DispId 213. The returned BSTR is converted to a string and freed by the marshaler.
        /// </summary>
        [System.Runtime.InteropServices.DispId(213)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
        string Stop();
        /// <summary>
        /// DispId 214. It is declared last, so it takes the final slot of IElection.
        /// </summary>
        [System.Runtime.InteropServices.DispId(214)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void StopDownload();
    }
    /// <summary>
    /// Shares its GUID with IElection. The _Event base has the KeyStatus, DataDownload, Elector and
    /// Referrer events.
    /// </summary>
    [ComImport, Guid("39700465-D1B1-5FEF-8865-8E898AC3117F"), CoClass(typeof(ElectionClass))]
    public interface Election : IElection, IElectionEvents_Event
    {
    }
    [ComImport, Guid("E49BC44F-A50A-5E29-8A48-85299260251E"), TypeLibType((short)(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable))]
    public partial interface IEvaluation
    {
        /// <summary>
        /// DispId 201. The interface pointer inside the BaseConnection instance is what reaches the
        /// server.
        /// </summary>
        [System.Runtime.InteropServices.DispId(201)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.CompilerServices.SpecialName()]
        void let_BaseConnection([System.Runtime.InteropServices.In()][System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] TorteNix.BaseConnection Value);
        /// <summary>
        /// DispId 202. Start and Stop come right after the put here, before the download members.
        /// </summary>
        [System.Runtime.InteropServices.DispId(202)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
        string Start();
        /// <summary>
        /// DispId 203. It returns a BSTR as a string, or null for a null BSTR.
        /// </summary>
        [System.Runtime.InteropServices.DispId(203)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
        string Stop();
        /// <summary>
        /// DispId 212. The only download start in IEvaluation takes KeyIDs as a BSTR and DataBuf as
        /// a VARIANT.
        /// </summary>
        [System.Runtime.InteropServices.DispId(212)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
        string StartDownloadRules([System.Runtime.InteropServices.In()][System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string KeyIDs, [System.Runtime.InteropServices.In()][System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object DataBuf);
        /// <summary>
        /// DispId 213. It has no arguments and no result.
        /// </summary>
        [System.Runtime.InteropServices.DispId(213)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void StopDownload();
        /// <summary>
        /// DispId 214. It has eleven int parameters pushed in order, with the eight GradeN values
        /// passed as plain 32-bit ints. Transposing two of them compiles without error and sends
        /// the wrong value.
        /// </summary>
        [System.Runtime.InteropServices.DispId(214)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void ShowResult([System.Runtime.InteropServices.In()] int KeyID, [System.Runtime.InteropServices.In()] int Mode, [System.Runtime.InteropServices.In()] int NoKey, [System.Runtime.InteropServices.In()] int Grade1, [System.Runtime.InteropServices.In()] int Grade2, [System.Runtime.InteropServices.In()] int Grade3, [System.Runtime.InteropServices.In()] int Grade4, [System.Runtime.InteropServices.In()] int Grade5, [System.Runtime.InteropServices.In()] int Grade6, [System.Runtime.InteropServices.In()] int Grade7, [System.Runtime.InteropServices.In()] int Grade8);
    }
    /// <summary>
    /// Shares its GUID with IEvaluation. The _Event base adds the KeyStatus, DataDownload and
    /// KeyStatusSN events.
    /// </summary>
    [ComImport, Guid("E49BC44F-A50A-5E29-8A48-85299260251E"), CoClass(typeof(EvaluationClass))]
    public interface Evaluation : IEvaluation, IEvaluationEvents_Event
    {
    }
    [ComImport, Guid("D5CD941E-BEFF-543A-8BEA-1234AB3D5A36"), TypeLibType((short)(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable))]
    public partial interface IEvaluationRuleExplain
    {
        /// <summary>
        /// DispId 201. It is the first member after the IDispatch slots.
        /// </summary>
        [System.Runtime.InteropServices.DispId(201)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.CompilerServices.SpecialName()]
        void let_BaseConnection([System.Runtime.InteropServices.In()][System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] TorteNix.BaseConnection Value);
        /// <summary>
        /// DispId 202. It is named StartDownload, with no suffix, but it takes the same BSTR and
        /// VARIANT pair as the StartDownloadItems methods.
        /// </summary>
        [System.Runtime.InteropServices.DispId(202)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
        string StartDownload([System.Runtime.InteropServices.In()][System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string KeyIDs, [System.Runtime.InteropServices.In()][System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object DataBuf);
        /// <summary>
        /// DispId 203. With only three members, IEvaluationRuleExplain ends here.
        /// </summary>
        [System.Runtime.InteropServices.DispId(203)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void StopDownload();
    }
    /// <summary>
    /// Shares its GUID with IEvaluationRuleExplain. Its _Event base has one event, DataDownload.
    /// </summary>
    [ComImport, Guid("D5CD941E-BEFF-543A-8BEA-1234AB3D5A36"), CoClass(typeof(EvaluationRuleExplainClass))]
    public interface EvaluationRuleExplain : IEvaluationRuleExplain, IEvaluationRuleExplainEvents_Event
    {
    }
    [ComImport, Guid("401B7817-6D65-5A16-BAC8-279F5567A778"), TypeLibType((short)(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable))]
    public partial interface IExamination
    {
        /// <summary>
        /// DispId 201. The put accepts the BaseConnection as an interface pointer.
        /// </summary>
        [System.Runtime.InteropServices.DispId(201)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.CompilerServices.SpecialName()]
        void let_BaseConnection([System.Runtime.InteropServices.In()][System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] TorteNix.BaseConnection Value);
        /// <summary>
        /// DispId 206. It is the second member of IExamination, so it takes the second slot after
        /// IDispatch whatever its id.
        /// </summary>
        [System.Runtime.InteropServices.DispId(206)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
        string Start();
        /// <summary>
        /// DispId 207. The returned BSTR is marshaled back to a string.
        /// </summary>
        [System.Runtime.InteropServices.DispId(207)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
        string Stop();
        /// <summary>
        /// DispId 208. Like Start and Stop, Quit returns a BSTR, and a failing HRESULT becomes a
        /// COMException.
        /// </summary>
        [System.Runtime.InteropServices.DispId(208)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
        string Quit();
        /// <summary>
        /// DispId 209. It takes one KeyID and returns nothing.
        /// </summary>
        [System.Runtime.InteropServices.DispId(209)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void GetExamResult([System.Runtime.InteropServices.In()] int KeyID);
        /// <summary>
        /// DispId 210. The bool has no MarshalAs, so on this COM interface it is passed as a
        /// VARIANT_BOOL: true becomes -1 and false becomes 0.
        /// </summary>
        [System.Runtime.InteropServices.DispId(210)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void SetPreSubmit([System.Runtime.InteropServices.In()] int KeyID, [System.Runtime.InteropServices.In()] bool Enabled);
        /// <summary>
        /// DispId 211. IExaminationEvents also has a member named ClearCounter, but the two are
        /// bound separately, one as a call out and one as a fired event.
        /// </summary>
        [System.Runtime.InteropServices.DispId(211)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void ClearCounter([System.Runtime.InteropServices.In()] int KeyID);
        /// <summary>
        /// DispId 212. This is the plural form of GetExamResult and takes KeyIDs as a single BSTR
        /// instead of an int.
        /// </summary>
        [System.Runtime.InteropServices.DispId(212)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void GetExamResults([System.Runtime.InteropServices.In()][System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string KeyIDs);
        /// <summary>
        /// DispId 213. It takes no arguments, and it is the last slot of IExamination.
        /// </summary>
        [System.Runtime.InteropServices.DispId(213)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void ExitExamResults();
    }
    /// <summary>
    /// Shares its GUID with IExamination. The _Event base adds the ExamProgress, ExamResult,
    /// SubmittedAdvance and SubmittedDataSN events.
    /// </summary>
    [ComImport, Guid("401B7817-6D65-5A16-BAC8-279F5567A778"), CoClass(typeof(ExaminationClass))]
    public interface Examination : IExamination, IExaminationEvents_Event
    {
    }
    [ComImport, Guid("AC10C1BA-8423-5903-AF35-C75EC1D541EA"), TypeLibType((short)(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable))]
    public partial interface IFileDownload
    {
        /// <summary>
        /// DispId 201. The put is marked SpecialName as a property accessor.
        /// </summary>
        [System.Runtime.InteropServices.DispId(201)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.CompilerServices.SpecialName()]
        void let_BaseConnection([System.Runtime.InteropServices.In()][System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] TorteNix.BaseConnection Value);
        /// <summary>
        /// DispId 202. Unlike the other StartDownload methods, both arguments here are BSTRs and
        /// there is no VARIANT buffer, so FileName reaches the server as a string.
        /// </summary>
        [System.Runtime.InteropServices.DispId(202)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
        string StartDownload([System.Runtime.InteropServices.In()][System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string KeyIDs, [System.Runtime.InteropServices.In()][System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string FileName);
        /// <summary>
        /// DispId 203. It takes no arguments and returns no result.
        /// </summary>
        [System.Runtime.InteropServices.DispId(203)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void StopDownload();
    }
    /// <summary>
    /// Shares its GUID with IFileDownload. Its _Event base has the DataDownload event.
    /// </summary>
    [ComImport, Guid("AC10C1BA-8423-5903-AF35-C75EC1D541EA"), CoClass(typeof(FileDownloadClass))]
    public interface FileDownload : IFileDownload, IFileDownloadEvents_Event
    {
    }
    [ComImport, Guid("2FEBF267-FF27-54B7-BD93-E3BF41FB2186"), TypeLibType((short)(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable))]
    public partial interface IGrade
    {
        /// <summary>
        /// DispId 201. The argument is marshaled as an interface pointer.
        /// </summary>
        [System.Runtime.InteropServices.DispId(201)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.CompilerServices.SpecialName()]
        void let_BaseConnection([System.Runtime.InteropServices.In()][System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] TorteNix.BaseConnection Value);
        /// <summary>
        /// DispId 202. IGrade has the same three members as IChoices, at the same ids and in the
        /// same order.
        /// </summary>
        [System.Runtime.InteropServices.DispId(202)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
        string Start();
        /// <summary>
        /// DispId 203. The BSTR result comes back as a string, or null.
        /// </summary>
        [System.Runtime.InteropServices.DispId(203)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
        string Stop();
    }
    /// <summary>
    /// Shares its GUID with IGrade. The _Event base adds the KeyStatus and KeyStatusSN events.
    /// </summary>
    [ComImport, Guid("2FEBF267-FF27-54B7-BD93-E3BF41FB2186"), CoClass(typeof(GradeClass))]
    public interface Grade : IGrade, IGradeEvents_Event
    {
    }
    [ComImport, Guid("6D2FE11D-5391-5691-9231-E42668DD58AF"), TypeLibType((short)(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable))]
    public partial interface IHardwareMonitor
    {
        /// <summary>
        /// DispId 201. This put is the only member of IHardwareMonitor, so early-bound calls use
        /// the first slot after IDispatch.
        /// </summary>
        [System.Runtime.InteropServices.DispId(201)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.CompilerServices.SpecialName()]
        void let_BaseConnection([System.Runtime.InteropServices.In()][System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] TorteNix.BaseConnection Value);
    }
    /// <summary>
    /// Shares its GUID with IHardwareMonitor. Its _Event base has the KeyStatus and KeyStatusSN
    /// events.
    /// </summary>
    [ComImport, Guid("6D2FE11D-5391-5691-9231-E42668DD58AF"), CoClass(typeof(HardwareMonitorClass))]
    public interface HardwareMonitor : IHardwareMonitor, IHardwareMonitorEvents_Event
    {
    }
    [ComImport, Guid("85440A13-25BD-5EA6-A232-020A23B41ECC"), TypeLibType((short)(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable))]
    public partial interface IHardwareTest
    {
        /// <summary>
        /// DispId 201. The put comes first, as in every class interface here.
        /// </summary>
        [System.Runtime.InteropServices.DispId(201)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.CompilerServices.SpecialName()]
        void let_BaseConnection([System.Runtime.InteropServices.In()][System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] TorteNix.BaseConnection Value);
        /// <summary>
        /// DispId 202. It returns a BSTR that the marshaler converts to a string and frees.
        /// </summary>
        [System.Runtime.InteropServices.DispId(202)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
        string Start();
        /// <summary>
        /// DispId 203. It is the last slot of IHardwareTest.
        /// </summary>
        [System.Runtime.InteropServices.DispId(203)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
        string Stop();
    }
    /// <summary>
    /// Shares its GUID with IHardwareTest. The _Event base adds the four test and monitor status
    /// events.
    /// </summary>
    [ComImport, Guid("85440A13-25BD-5EA6-A232-020A23B41ECC"), CoClass(typeof(HardwareTestClass))]
    public interface HardwareTest : IHardwareTest, IHardwareTestEvents_Event
    {
    }
    [ComImport, Guid("9A331D64-38A7-50A0-A9CE-66EBB81CFFAF"), TypeLibType((short)(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable))]
    public partial interface IHomework
    {
        /// <summary>
        /// DispId 201. This interface writes the attribute names with the Attribute suffix, which
        /// the compiler treats the same as the short form.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        [DispIdAttribute(201)]
        [SpecialName()]
        void let_BaseConnection([In, MarshalAs(UnmanagedType.Interface)] BaseConnection Value);
        /// <summary>
        /// DispId 204. It returns a BSTR and takes no input.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        [DispIdAttribute(204)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string StartReceive();
        /// <summary>
        /// DispId 205. It follows StartReceive, and the two adjacent slots must stay in this order.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        [DispIdAttribute(205)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string StopReceive();
        /// <summary>
        /// DispId 206. The two ints are passed in order, KeyID then HomeworkID.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        [DispIdAttribute(206)]
        void GetHomeworkResultByID([In] int KeyID, [In] int HomeworkID);
        /// <summary>
        /// DispId 208. It takes four arguments: a BSTR, an int, a BSTR, and a VARIANT built from
        /// DataBuf's runtime type. A null HomeworkName is passed as a null BSTR.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        [DispIdAttribute(208)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string StartDownload([In, MarshalAs(UnmanagedType.BStr)] string KeyIDs, [In] int HomeworkID, [In, MarshalAs(UnmanagedType.BStr)] string HomeworkName, [In, MarshalAs(UnmanagedType.Struct)] object DataBuf);
        /// <summary>
        /// DispId 209. It is the last member of IHomework.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        [DispIdAttribute(209)]
        void StopDownload();
    }
    /// <summary>
    /// Shares its GUID with IHomework. The _Event base has the HomeworkResult and DataDownload
    /// events.
    /// </summary>
    [ComImport, Guid("9A331D64-38A7-50A0-A9CE-66EBB81CFFAF"), CoClass(typeof(HomeworkClass))]
    public interface Homework : IHomework, IHomeworkEvents_Event
    {
    }
    [ComImport, Guid("578E3702-84B1-57C0-B12B-93241A50A887"), TypeLibType((short)(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable))]
    public partial interface IKeypadManage
    {
        /// <summary>
        /// DispId 201. Here SpecialName sits between MethodImpl and DispId, and that order does not
        /// matter.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        [DispId(201)]
        void let_BaseConnection([In] [MarshalAs(UnmanagedType.Interface)] BaseConnection Value);
        /// <summary>
        /// DispId 202. It takes a single KeyID as a 32-bit int.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(202)]
        void RemoteOff([In] int KeyID);
        /// <summary>
        /// DispId 203. It takes no arguments and returns nothing, so any answer has to reach
        /// managed code some other way; IKeypadManageEvents declares a KeyConfig member.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(203)]
        void GetConfig();
        /// <summary>
        /// DispId 204. KeyID and OffTime are passed by value, in order.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(204)]
        void SetConfig([In] int KeyID, [In] int OffTime);
        /// <summary>
        /// DispId 205. Like GetConfig it takes no arguments and has no result.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(205)]
        void GetModelInfo();
        /// <summary>
        /// DispId 206. This is one of the two KeypadManage members that return a BSTR.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.BStr)]
        [DispId(206)]
        string StartCommTest([In] int KeyID);
        /// <summary>
        /// DispId 207. It returns a BSTR and takes no argument.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(207)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string StopCommTest();
        /// <summary>
        /// DispId 208. It passes two ints.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(208)]
        void ShowKeyInfo([In] int KeyID, [In] int ShowMode);
        /// <summary>
        /// DispId 209. MatchCode is marshaled as a BSTR.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(209)]
        void SetMatchCode([In] int KeyID, [In] [MarshalAs(UnmanagedType.BStr)] string MatchCode);
        /// <summary>
        /// DispId 210. Four ints come before HSerial, a BSTR. The positional order must match the
        /// server's parameter order.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(210)]
        void SetModelInfo([In] int KeyID, [In] int HModel, [In] int HVer, [In] int SVer, [In] [MarshalAs(UnmanagedType.BStr)] string HSerial);
        /// <summary>
        /// DispId 211. It has nine parameters, mixing ints and two BSTRs. Each argument is
        /// marshaled separately and in order, so swapping two ints goes undetected.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(211)]
        void SetMatchIDChannel([In] int KeyID, [In] [MarshalAs(UnmanagedType.BStr)] string BaseHSerial, [In] int ZoneMode, [In] int IDMin, [In] int IDMax, [In] [MarshalAs(UnmanagedType.BStr)] string HSerial, [In] int NewChannel, [In] int IDPlus, [In] int IDValue);
        /// <summary>
        /// DispId 212. It passes three ints.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(212)]
        void SetConfigMatchMode([In] int KeyID, [In] int OffTime, [In] int MatchMode);
        /// <summary>
        /// DispId 213. It takes one KeyID and returns nothing.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(213)]
        void GetStudentName([In] int KeyID);
        /// <summary>
        /// DispId 214. StudentName travels as a BSTR, and a null string is sent as a null BSTR.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(214)]
        void SetStudentName([In] int KeyID, [In] [MarshalAs(UnmanagedType.BStr)] string StudentName);
        /// <summary>
        /// DispId 215. It takes one KeyID.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(215)]
        void GetStudentID([In] int KeyID);
        /// <summary>
        /// DispId 216. StudentID is a BSTR here, not an int.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(216)]
        void SetStudentID([In] int KeyID, [In] [MarshalAs(UnmanagedType.BStr)] string StudentID);
        /// <summary>
        /// DispId 217. It is the last member, and it takes the two bounds as plain ints with no
        /// check that KeyIDMin is at most KeyIDMax.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(217)]
        void RemoteOffRange([In] int KeyIDMin, [In] int KeyIDMax);
    }
    /// <summary>
    /// Shares its GUID with IKeypadManage. The _Event base adds the six Key events.
    /// </summary>
    [ComImport, Guid("578E3702-84B1-57C0-B12B-93241A50A887"), CoClass(typeof(KeypadManageClass))]
    public interface KeypadManage : IKeypadManage, IKeypadManageEvents_Event
    {
    }
    [ComImport, Guid("87813A6F-6F71-5B79-B10D-5F931D136328"), TypeLibType((short)(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable))]
    public partial interface IMessage
    {
        /// <summary>
        /// DispId 201. It is the property accessor for BaseConnection.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        [DispId(201)]
        void let_BaseConnection([In] [MarshalAs(UnmanagedType.Interface)] BaseConnection Value);
        /// <summary>
        /// DispId 202. Unlike the other Start methods, this one takes arguments: KeyIDs and Text
        /// are both BSTRs.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(202)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string Start([In] [MarshalAs(UnmanagedType.BStr)] string KeyIDs, [In] [MarshalAs(UnmanagedType.BStr)] string Text);
        /// <summary>
        /// DispId 203. This Stop returns nothing, whereas most Stop members here return a BSTR.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(203)]
        void Stop();
    }
    /// <summary>
    /// Shares its GUID with IMessage. The _Event base has the KeyStatus and ReceiveMessage events.
    /// </summary>
    [ComImport, Guid("87813A6F-6F71-5B79-B10D-5F931D136328"), CoClass(typeof(MessageClass))]
    public interface Message : IMessage, IMessageEvents_Event
    {
    }
    [ComImport, Guid("456B208A-2B95-568E-9699-C9ED2EAAE760"), TypeLibType((short)(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable))]
    public partial interface IMobileBaseManage
    {
        /// <summary>
        /// DispId 201. The argument is marshaled as an interface pointer.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        [DispId(201)]
        void let_BaseConnection([In] [MarshalAs(UnmanagedType.Interface)] BaseConnection Value);
        /// <summary>
        /// DispId 202. EnabledMobileBase has no MarshalAs, so it goes out as a VARIANT_BOOL, where
        /// true is -1.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(202)]
        void SetEnabled([In] int MobileBaseID, [In] bool EnabledMobileBase);
    }
    /// <summary>
    /// Shares its GUID with IMobileBaseManage. Its _Event base has the single Enabled event.
    /// </summary>
    [ComImport, Guid("456B208A-2B95-568E-9699-C9ED2EAAE760"), CoClass(typeof(MobileBaseManageClass))]
    public interface MobileBaseManage : IMobileBaseManage, IMobileBaseManageEvents_Event
    {
    }
    [ComImport, Guid("482BF10A-9E66-5EEB-9965-CD6C0571D273"), TypeLibType((short)(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable))]
    public partial interface IMultipleAssess
    {
        /// <summary>
        /// DispId 201. It occupies the first slot after IDispatch.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        [DispId(201)]
        void let_BaseConnection([In] [MarshalAs(UnmanagedType.Interface)] BaseConnection Value);
        /// <summary>
        /// DispId 213. The four StartDownload members of IMultipleAssess all take the same BSTR
        /// plus VARIANT pair.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.BStr)]
        [DispId(213)]
        string StartDownloadItemsName([In] [MarshalAs(UnmanagedType.BStr)] string KeyIDs, [In] [MarshalAs(UnmanagedType.Struct)] object DataBuf);
        /// <summary>
        /// DispId 214. Here the return attribute comes before DispId, which has no effect on
        /// marshaling.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.BStr)]
        [DispId(214)]
        string StartDownloadAssessRules([In] [MarshalAs(UnmanagedType.BStr)] string KeyIDs, [In] [MarshalAs(UnmanagedType.Struct)] object DataBuf);
        /// <summary>
        /// DispId 215. It is identical in shape to the methods around it, so only its slot and id
        /// select the native method.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.BStr)]
        [DispId(215)]
        string StartDownloadEvaluationRules([In] [MarshalAs(UnmanagedType.BStr)] string KeyIDs, [In] [MarshalAs(UnmanagedType.Struct)] object DataBuf);
        /// <summary>
        /// DispId 216. DataBuf becomes a VARIANT, and null becomes VT_EMPTY.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(216)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string StartDownloadScoreRules([In] [MarshalAs(UnmanagedType.BStr)] string KeyIDs, [In] [MarshalAs(UnmanagedType.Struct)] object DataBuf);
        /// <summary>
        /// DispId 217. It takes no arguments.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(217)]
        void StopDownload();
        /// <summary>
        /// DispId 218. It returns a BSTR.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(218)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string Start();
        /// <summary>
        /// DispId 219. It is the last slot of IMultipleAssess.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.BStr)]
        [DispId(219)]
        string Stop();
    }
    /// <summary>
    /// Shares its GUID with IMultipleAssess. The _Event base adds the KeyStatus and DataDownload
    /// events.
    /// </summary>
    [ComImport, Guid("482BF10A-9E66-5EEB-9965-CD6C0571D273"), CoClass(typeof(MultipleAssessClass))]
    public interface MultipleAssess : IMultipleAssess, IMultipleAssessEvents_Event
    {
    }
    [ComImport, Guid("791BA748-9098-5958-BEE5-2E056A174F55"), TypeLibType((short)(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable))]
    public partial interface INumber
    {
        /// <summary>
        /// DispId 201. It is marked SpecialName as a property accessor.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        [DispId(201)]
        void let_BaseConnection([In] [MarshalAs(UnmanagedType.Interface)] BaseConnection Value);
        /// <summary>
        /// DispId 202. It returns a BSTR as a string.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(202)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string Start();
        /// <summary>
        /// DispId 203. It returns a BSTR as a string.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(203)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string Stop();
        /// <summary>
        /// DispId 213. TotalScore is a BSTR here, not a number, so the caller formats it before the
        /// call.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(213)]
        void ShowResult([In] int KeyID, [In] [MarshalAs(UnmanagedType.BStr)] string TotalScore);
    }
    /// <summary>
    /// Shares its GUID with INumber. The _Event base has the KeyStatus and KeyStatusSN events.
    /// </summary>
    [ComImport, Guid("791BA748-9098-5958-BEE5-2E056A174F55"), CoClass(typeof(NumberClass))]
    public interface Number : INumber, INumberEvents_Event
    {
    }
    [ComImport, Guid("5FFC3A59-33DC-5FCA-B2D0-E6691712C19A"), TypeLibType((short)(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable))]
    public partial interface IRequest
    {
        /// <summary>
        /// DispId 201. This put is the only member of IRequest.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        [DispId(201)]
        void let_BaseConnection([In] [MarshalAs(UnmanagedType.Interface)] BaseConnection Value);
    }
    /// <summary>
    /// Shares its GUID with IRequest. The _Event base adds the KeyStatus and ChairControl events.
    /// </summary>
    [ComImport, Guid("5FFC3A59-33DC-5FCA-B2D0-E6691712C19A"), CoClass(typeof(RequestClass))]
    public interface Request : IRequest, IRequestEvents_Event
    {
    }
    [ComImport, Guid("1B8F895D-2232-5CA5-B8AF-AAC5A3A5097A"), TypeLibType((short)(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable))]
    public partial interface IRushAnswer
    {
        /// <summary>
        /// DispId 201. The BaseConnection goes to the server as an interface pointer.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        [DispId(201)]
        void let_BaseConnection([In] [MarshalAs(UnmanagedType.Interface)] BaseConnection Value);
        /// <summary>
        /// DispId 203. It is the second member of IRushAnswer, regardless of the gap left by 202.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.BStr)]
        [DispId(203)]
        string Start();
        /// <summary>
        /// DispId 204. It returns a BSTR.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(204)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string Stop();
    }
    /// <summary>
    /// Shares its GUID with IRushAnswer. Its _Event base has the KeyStatus and KeyStatusSN events.
    /// </summary>
    [ComImport, Guid("1B8F895D-2232-5CA5-B8AF-AAC5A3A5097A"), CoClass(typeof(RushAnswerClass))]
    public interface RushAnswer : IRushAnswer, IRushAnswerEvents_Event
    {
    }
    [ComImport, Guid("47787351-61D9-5832-91D7-5D3B1C373380"), TypeLibType((short)(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable))]
    public partial interface IScore
    {
        /// <summary>
        /// DispId 201. It is the first slot after IDispatch.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        [DispId(201)]
        void let_BaseConnection([In] [MarshalAs(UnmanagedType.Interface)] BaseConnection Value);
        /// <summary>
        /// DispId 202. It returns a BSTR.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(202)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string Start();
        /// <summary>
        /// DispId 203. It returns a BSTR.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(203)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string Stop();
        /// <summary>
        /// DispId 212. It has the same signature as INumber.ShowResult but a different id, 212
        /// rather than 213.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(212)]
        void ShowResult([In] int KeyID, [In] [MarshalAs(UnmanagedType.BStr)] string TotalScore);
        /// <summary>
        /// DispId 216. It takes one KeyID, and it is the last slot of IScore.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(216)]
        void CleanRecord([In] int KeyID);
    }
    /// <summary>
    /// Shares its GUID with IScore. The _Event base adds four events, among them KeyCleanRecord.
    /// </summary>
    [ComImport, Guid("47787351-61D9-5832-91D7-5D3B1C373380"), CoClass(typeof(ScoreClass))]
    public interface Score : IScore, IScoreEvents_Event
    {
    }
    [ComImport, Guid("B83F99EC-12B8-536C-8D85-6CDA062DA7B4"), TypeLibType((short)(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable))]
    public partial interface IScoreRuleExplain
    {
        /// <summary>
        /// DispId 201. It is the property accessor for BaseConnection.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        [DispId(201)]
        void let_BaseConnection([In] [MarshalAs(UnmanagedType.Interface)] BaseConnection Value);
        /// <summary>
        /// DispId 202. It takes the same BSTR and VARIANT pair as
        /// IEvaluationRuleExplain.StartDownload.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(202)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string StartDownload([In] [MarshalAs(UnmanagedType.BStr)] string KeyIDs, [In] [MarshalAs(UnmanagedType.Struct)] object DataBuf);
        /// <summary>
        /// DispId 203. It takes no arguments.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(203)]
        void StopDownload();
    }
    /// <summary>
    /// Shares its GUID with IScoreRuleExplain. Its _Event base has one event, DataDownload.
    /// </summary>
    [ComImport, Guid("B83F99EC-12B8-536C-8D85-6CDA062DA7B4"), CoClass(typeof(ScoreRuleExplainClass))]
    public interface ScoreRuleExplain : IScoreRuleExplain, IScoreRuleExplainEvents_Event
    {
    }
    [ComImport, Guid("F02A7358-6F12-52C7-9DFD-849B7B679D63"), TypeLibType((short)(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable))]
    public partial interface ISelfExercise
    {
        /// <summary>
        /// DispId 201. The argument is marshaled as an interface pointer.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        [DispId(201)]
        void let_BaseConnection([In] [MarshalAs(UnmanagedType.Interface)] BaseConnection Value);
        /// <summary>
        /// DispId 202. It has the same four-argument shape as IHomework.StartDownload: a BSTR, an
        /// int id, a BSTR name, and a VARIANT buffer.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.BStr)]
        [DispId(202)]
        string StartDownload([In] [MarshalAs(UnmanagedType.BStr)] string KeyIDs, [In] int ExerciseID, [In] [MarshalAs(UnmanagedType.BStr)] string ExerciseName, [In] [MarshalAs(UnmanagedType.Struct)] object DataBuf);
        /// <summary>
        /// DispId 203. It is the last slot.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(203)]
        void StopDownload();
    }
    /// <summary>
    /// Shares its GUID with ISelfExercise. Its _Event base has the DataDownload event.
    /// </summary>
    [ComImport, Guid("F02A7358-6F12-52C7-9DFD-849B7B679D63"), CoClass(typeof(SelfExerciseClass))]
    public interface SelfExercise : ISelfExercise, ISelfExerciseEvents_Event
    {
    }
    [ComImport, Guid("C7918B5B-0DA1-5B9F-8A92-2FCDBA7C461E"), TypeLibType((short)(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable))]
    public partial interface ISequence
    {
        /// <summary>
        /// DispId 201. It is marked SpecialName.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        [DispId(201)]
        void let_BaseConnection([In] [MarshalAs(UnmanagedType.Interface)] BaseConnection Value);
        /// <summary>
        /// DispId 202. It returns a BSTR.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(202)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string Start();
        /// <summary>
        /// DispId 203. It returns a BSTR.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(203)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string Stop();
    }
    /// <summary>
    /// Shares its GUID with ISequence. The _Event base has the KeyStatus and KeyStatusSN events.
    /// </summary>
    [ComImport, Guid("C7918B5B-0DA1-5B9F-8A92-2FCDBA7C461E"), CoClass(typeof(SequenceClass))]
    public interface Sequence : ISequence, ISequenceEvents_Event
    {
    }
    [ComImport, Guid("84B0C976-18C8-55BD-B71B-B71C8147420C"), TypeLibType((short)(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable))]
    public partial interface ISignIn
    {
        /// <summary>
        /// DispId 201. MethodImpl and SpecialName share one attribute list here, which the compiler
        /// reads as two attributes.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), SpecialName]
        [DispId(201)]
        void let_BaseConnection([In, MarshalAs(UnmanagedType.Interface)] BaseConnection Value);
        /// <summary>
        /// DispId 202. It returns a BSTR.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(202)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string Start();
        /// <summary>
        /// DispId 203. It returns a BSTR.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(203)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string Stop();
        /// <summary>
        /// DispId 207. It passes two ints.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(207)]
        void SetAuthorize([In] int KeyID, [In] int AuthMode);
        /// <summary>
        /// DispId 208. It takes no arguments and returns nothing.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(208)]
        void StopBackgroundSignIn();
        /// <summary>
        /// DispId 211. SerialID is a BSTR, and NewKeyID is a 32-bit int.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(211)]
        void SetDynamicID([In, MarshalAs(UnmanagedType.BStr)] string SerialID, [In] int NewKeyID);
        /// <summary>
        /// DispId 212. StartLogin and StopLogin return BSTRs, like Start and Stop.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(212)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string StartLogin();
        /// <summary>
        /// DispId 213. It is adjacent to StartLogin in both id and slot.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(213)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string StopLogin();
        /// <summary>
        /// DispId 214. It passes four ints in order.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(214)]
        void ShowResult([In] int KeyID, [In] int NoArrival, [In] int ShouldArrival, [In] int RealArrival);
        /// <summary>
        /// DispId 216. HSerial is a BSTR, and it is the last member of ISignIn.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(216)]
        void SetAuthorizeBySN([In, MarshalAs(UnmanagedType.BStr)] string HSerial, [In] int AuthMode);
    }
    /// <summary>
    /// Shares its GUID with ISignIn. The _Event base adds eleven events, the most of any interface
    /// in this file.
    /// </summary>
    [ComImport, Guid("84B0C976-18C8-55BD-B71B-B71C8147420C"), CoClass(typeof(SignInClass))]
    public interface SignIn : ISignIn, ISignInEvents_Event
    {
    }
    [ComImport, Guid("AF4C796A-1F4F-5DBE-968B-CF56AA40C65C"), TypeLibType((short)(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable))]
    public partial interface ITrueFalse
    {
        /// <summary>
        /// DispId 201. It is the property accessor.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), SpecialName]
        [DispId(201)]
        void let_BaseConnection([In, MarshalAs(UnmanagedType.Interface)] BaseConnection Value);
        /// <summary>
        /// DispId 206. It is the second slot of ITrueFalse.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(206)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string Start();
        /// <summary>
        /// DispId 207. It returns a BSTR.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(207)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string Stop();
    }
    /// <summary>
    /// Shares its GUID with ITrueFalse. The _Event base has the KeyStatus and KeyStatusSN events.
    /// </summary>
    [ComImport, Guid("AF4C796A-1F4F-5DBE-968B-CF56AA40C65C"), CoClass(typeof(TrueFalseClass))]
    public interface TrueFalse : ITrueFalse, ITrueFalseEvents_Event
    {
    }
    [ComImport, Guid("6424D4E2-E2E1-58C2-977C-64924A8AA845"), TypeLibType((short)(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable))]
    public partial interface IVote
    {
        /// <summary>
        /// DispId 201. The argument is marshaled as an interface pointer.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), SpecialName]
        [DispId(201)]
        void let_BaseConnection([In, MarshalAs(UnmanagedType.Interface)] BaseConnection Value);
        /// <summary>
        /// DispId 206. It returns a BSTR.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(206)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string Start();
        /// <summary>
        /// DispId 207. It returns a BSTR.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(207)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string Stop();
        /// <summary>
        /// DispId 208. It passes six ints in order, from KeyID through Abs.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(208)]
        void ShowResult([In] int KeyID, [In] int PassStatus, [In] int NoKey, [In] int Yes, [In] int No, [In] int Abs);
    }
    /// <summary>
    /// Shares its GUID with IVote. The _Event base has the KeyStatus and KeyStatusSN events.
    /// </summary>
    [ComImport, Guid("6424D4E2-E2E1-58C2-977C-64924A8AA845"), CoClass(typeof(VoteClass))]
    public interface Vote : IVote, IVoteEvents_Event
    {
    }
    [ComImport, Guid("70B4AF8F-B09D-5020-AC30-17E7C3758B66"), TypeLibType((short)(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable))]
    public partial interface IWordStock
    {
        /// <summary>
        /// DispId 201. It is the property accessor.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), SpecialName]
        [DispId(201)]
        void let_BaseConnection([In, MarshalAs(UnmanagedType.Interface)] BaseConnection Value);
        /// <summary>
        /// DispId 202. All three arguments are BSTRs, including KeypadMode, so the mode is sent as
        /// text rather than as an int.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(202)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string StartDownload([In, MarshalAs(UnmanagedType.BStr)] string KeypadMode, [In, MarshalAs(UnmanagedType.BStr)] string KeyIDs, [In, MarshalAs(UnmanagedType.BStr)] string Words);
        /// <summary>
        /// DispId 203. It is the last slot of IWordStock.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(203)]
        void StopDownload();
    }
    /// <summary>
    /// Shares its GUID with IWordStock. Its _Event base has one event, DataDownload.
    /// </summary>
    [ComImport, Guid("70B4AF8F-B09D-5020-AC30-17E7C3758B66"), CoClass(typeof(WordStockClass))]
    public interface WordStock : IWordStock, IWordStockEvents_Event
    {
    }
    /// <summary>
    /// [ComEventInterface] ties this interface to IAvoidItemsDownloadEvents and names the provider
    /// type the runtime creates to serve its events. FHidden keeps it out of type library browsers.
    /// </summary>
    [ComEventInterface(typeof(IAvoidItemsDownloadEvents), typeof(IAvoidItemsDownloadEvents_EventProvider)), TypeLibType(TypeLibTypeFlags.FHidden)]
    public interface IAvoidItemsDownloadEvents_Event
    {
        /// <summary>
        /// A handler added here is served by IAvoidItemsDownloadEvents_EventProvider, whose
        /// explicit DataDownload accessor forwards to add_DataDownload.
        /// </summary>
        event IAvoidItemsDownloadEvents_DataDownloadEventHandler DataDownload;
    }
    /// <summary>
    /// Names IBaseConnectionEvents as the source and IBaseConnectionEvents_EventProvider as the
    /// provider.
    /// </summary>
    [ComEventInterface(typeof(IBaseConnectionEvents), typeof(IBaseConnectionEvents_EventProvider)), TypeLibType(TypeLibTypeFlags.FHidden)]
    public interface IBaseConnectionEvents_Event
    {
        /// <summary>
        /// The three events here are served by IBaseConnectionEvents_EventProvider.
        /// </summary>
        event IBaseConnectionEvents_BaseOnLineEventHandler BaseOnLine;
        event IBaseConnectionEvents_OutputDataEventHandler OutputData;
        event IBaseConnectionEvents_InputDataEventHandler InputData;
    }
    /// <summary>
    /// [ComVisible(false)] keeps this delegate out of what COM sees, so it is used only by managed
    /// handlers. Its six int parameters receive the fired arguments in order.
    /// </summary>
    [ComVisible(false)]
    public delegate void IBaseManageEvents_BasicFeatureEventHandler(int a, int b, int c, int d, int e, int f);
    /// <summary>
    /// Its parameters are an int and then two strings, which arrive as BSTRs in the fired call.
    /// </summary>
    [ComVisible(false)]
    public delegate void IBaseManageEvents_BaseSoftDogEventHandler(int a, string b, string c);
    /// <summary>
    /// Four ints and then a string, in the order the server fires them.
    /// </summary>
    [ComVisible(false)]
    public delegate void IBaseManageEvents_MatchStatusEventHandler(int a, int b, int c, int d, string e);
    /// <summary>
    /// Four ints.
    /// </summary>
    [ComVisible(false)]
    public delegate void IBaseManageEvents_ChannelEvaluateEventHandler(int a, int b, int c, int d);
    /// <summary>
    /// An int followed by a string.
    /// </summary>
    [ComVisible(false)]
    public delegate void IBaseManageEvents_BaseSubnetMaskEventHandler(int a, string b);
    /// <summary>
    /// Names IBaseManageEvents as the source and IBaseManageEvents_EventProvider as the provider
    /// for these seventeen events.
    /// </summary>
    [ComEventInterface(typeof(IBaseManageEvents), typeof(IBaseManageEvents_EventProvider)), TypeLibType(TypeLibTypeFlags.FHidden)]
    public interface IBaseManageEvents_Event
    {
        /// <summary>
        /// Uses the six-int delegate declared above.
        /// </summary>
        event IBaseManageEvents_BasicFeatureEventHandler BasicFeature;
        event IBaseManageEvents_BaseConfigEventHandler BaseConfig;
        event IBaseManageEvents_BaseModelInfoEventHandler BaseModelInfo;
        /// <summary>
        /// Uses the delegate declared above with an int followed by two strings.
        /// </summary>
        event IBaseManageEvents_BaseSoftDogEventHandler BaseSoftDog;
        /// <summary>
        /// Uses the MatchStatus delegate, which takes four ints and a string.
        /// </summary>
        event IBaseManageEvents_MatchStatusEventHandler MatchStatus;
        /// <summary>
        /// Uses the four-int ChannelEvaluate delegate.
        /// </summary>
        event IBaseManageEvents_ChannelEvaluateEventHandler ChannelEvaluate;
        event IBaseManageEvents_BaseIPAddressEventHandler BaseIPAddress;
        event IBaseManageEvents_BaseMACAddressEventHandler BaseMACAddress;
        event IBaseManageEvents_BaseMatchCodeEventHandler BaseMatchCode;
        event IBaseManageEvents_BaseAddConfigEventHandler BaseAddConfig;
        event IBaseManageEvents_BaseMultichannelEventHandler BaseMultichannel;
        event IBaseManageEvents_BaseEnabledMobileBaseEventHandler BaseEnabledMobileBase;
        /// <summary>
        /// Uses the delegate declared above with an int followed by a string.
        /// </summary>
        event IBaseManageEvents_BaseSubnetMaskEventHandler BaseSubnetMask;
        event IBaseManageEvents_BaseGatewayAddressEventHandler BaseGatewayAddress;
        event IBaseManageEvents_ChannelInterferenceEventHandler ChannelInterference;
        event IBaseManageEvents_ChannelAutoChangeEventHandler ChannelAutoChange;
        event IBaseManageEvents_BaseModelInfoExEventHandler BaseModelInfoEx;
    }
    /// <summary>
    /// InterfaceIsIDispatch makes this a dispinterface: the server fires its members through
    /// IDispatch::Invoke by DispId, so declaration order does not matter but each id must match the
    /// one the server uses.
    /// </summary>
    [ComImport, Guid("7456D74E-DD77-4FAE-AAEF-705B6C71F8F8"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch), TypeLibType(TypeLibTypeFlags.FDispatchable)]
    public interface IBatchEvaluationEvents
    {
        /// <summary>
        /// DispId 201. The arguments arrive as VARIANTs and are converted to string, int, int and
        /// string by position.
        /// </summary>
        [DispId(201)]
        void KeyStatus(string percent, int Signals, int Message, string Face);
        /// <summary>
        /// DispId 202. The two ints come first and the string last.
        /// </summary>
        [DispId(202)]
        void DataDownload(int lastProgressValue, int MaxProgressValue, string Name);
    }
    /// <summary>
    /// Matches KeyStatus parameter for parameter, so a handler receives the fired values in the
    /// same order.
    /// </summary>
    [ComVisible(false)]
    public delegate void IBatchEvaluationEvents_KeyStatusEventHandler(string percent, int Signals, int Message, string Face);
    /// <summary>
    /// Matches DataDownload's three parameters.
    /// </summary>
    [ComVisible(false)]
    public delegate void IBatchEvaluationEvents_DataDownloadEventHandler(int lastProgressValue, int MaxProgressValue, string Name);
    /// <summary>
    /// Names the source interface and IBatchEvaluationEvents_EventProvider as the provider.
    /// </summary>
    [ComEventInterface(typeof(IBatchEvaluationEvents), typeof(IBatchEvaluationEvents_EventProvider)), TypeLibType(TypeLibTypeFlags.FHidden)]
    public interface IBatchEvaluationEvents_Event
    {
        /// <summary>
        /// Served by the explicit KeyStatus accessor of IBatchEvaluationEvents_EventProvider.
        /// </summary>
        event IBatchEvaluationEvents_KeyStatusEventHandler KeyStatus;
        /// <summary>
        /// Served by the explicit DataDownload accessor of the same provider.
        /// </summary>
        event IBatchEvaluationEvents_DataDownloadEventHandler DataDownload;
    }
    /// <summary>
    /// This is a dispinterface fired by DispId, and its GUID is the one a connection point for
    /// these events is found by.
    /// </summary>
    [ComImport, Guid("9C82A42D-27C5-4C0D-ABD9-4C1C6DE98400"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch), TypeLibType(TypeLibTypeFlags.FDispatchable)]
    public interface IBatchScoreEvents
    {
        /// <summary>
        /// DispId 201. It has the same shape as IBatchEvaluationEvents.KeyStatus, but the two
        /// interfaces do not share ids.
        /// </summary>
        [DispId(201)]
        void KeyStatus(string sequence, int status, int Index, string message);
        /// <summary>
        /// DispId 202. It has two ints followed by a string.
        /// </summary>
        [DispId(202)]
        void DataDownload(int downloaded, int total, string message);
    }
    /// <summary>
    /// Copies the KeyStatus parameter list.
    /// </summary>
    [ComVisible(false)]
    public delegate void IBatchScoreEvents_KeyStatusEventHandler(string sequence, int status, int Index, string message);
    /// <summary>
    /// Copies the DataDownload parameter list.
    /// </summary>
    [ComVisible(false)]
    public delegate void IBatchScoreEvents_DataDownloadEventHandler(int downloaded, int total, string message);
    /// <summary>
    /// Names IBatchScoreEvents_EventProvider as the provider.
    /// </summary>
    [ComEventInterface(typeof(IBatchScoreEvents), typeof(IBatchScoreEvents_EventProvider)), TypeLibType(TypeLibTypeFlags.FHidden)]
    public interface IBatchScoreEvents_Event
    {
        /// <summary>
        /// Forwarded by the provider to add_KeyStatus.
        /// </summary>
        event IBatchScoreEvents_KeyStatusEventHandler KeyStatus;
        /// <summary>
        /// Forwarded by the provider to add_DataDownload.
        /// </summary>
        event IBatchScoreEvents_DataDownloadEventHandler DataDownload;
    }
    /// <summary>
    /// This dispinterface's members are matched by DispId when the server fires them.
    /// </summary>
    [ComImport, Guid("FC1BA059-AA00-5691-A7D2-D68DCC97D8AD"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch), TypeLibType(TypeLibTypeFlags.FDispatchable)]
    public interface IBatchVoteEvents
    {
        /// <summary>
        /// DispId 201. It takes a string, two ints and a string.
        /// </summary>
        [DispId(201)]
        void KeyStatus(string baseTag, int mode, int status, string SN);
        /// <summary>
        /// DispId 202. It takes two ints and then a string.
        /// </summary>
        [DispId(202)]
        void DataDownload(int status, int percent, string SN);
    }
    /// <summary>
    /// Copies KeyStatus, so handlers see its four arguments in order.
    /// </summary>
    [ComVisible(false)]
    public delegate void IBatchVoteEvents_KeyStatusEventHandler(string baseTag, int mode, int status, string SN);
    /// <summary>
    /// Copies DataDownload.
    /// </summary>
    [ComVisible(false)]
    public delegate void IBatchVoteEvents_DataDownloadEventHandler(int status, int percent, string SN);
    /// <summary>
    /// Names IBatchVoteEvents_EventProvider, whose explicit accessors appear below in this file.
    /// </summary>
    [ComEventInterface(typeof(IBatchVoteEvents), typeof(IBatchVoteEvents_EventProvider)), TypeLibType(TypeLibTypeFlags.FHidden)]
    public interface IBatchVoteEvents_Event
    {
        /// <summary>
        /// Its add and remove go to the provider's add_KeyStatus and remove_KeyStatus.
        /// </summary>
        event IBatchVoteEvents_KeyStatusEventHandler KeyStatus;
        /// <summary>
        /// Its add and remove go to add_DataDownload and remove_DataDownload.
        /// </summary>
        event IBatchVoteEvents_DataDownloadEventHandler DataDownload;
    }
    /// <summary>
    /// A dispinterface whose members are fired by DispId.
    /// </summary>
    [ComImport, Guid("4B236772-EE0A-47F4-AE07-D7B54D86DAE9"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch), TypeLibType(TypeLibTypeFlags.FDispatchable)]
    public interface IBusinessResearchEvents
    {
        /// <summary>
        /// DispId 201. It takes a string, two ints and a string.
        /// </summary>
        [DispId(201)]
        void KeyStatus(string a, int b, int c, string d);
        /// <summary>
        /// DispId 202. It takes two ints and a string.
        /// </summary>
        [DispId(202)]
        void DataDownload(int a, int b, string c);
    }
    /// <summary>
    /// Copies KeyStatus.
    /// </summary>
    [ComVisible(false)]
    public delegate void IBusinessResearchEvents_KeyStatusEventHandler(string a, int b, int c, string d);
    /// <summary>
    /// Copies DataDownload.
    /// </summary>
    [ComVisible(false)]
    public delegate void IBusinessResearchEvents_DataDownloadEventHandler(int a, int b, string c);
    /// <summary>
    /// Names IBusinessResearchEvents_EventProvider as the provider.
    /// </summary>
    [ComEventInterface(typeof(IBusinessResearchEvents), typeof(IBusinessResearchEvents_EventProvider)), TypeLibType(TypeLibTypeFlags.FHidden)]
    public interface IBusinessResearchEvents_Event
    {
        event IBusinessResearchEvents_KeyStatusEventHandler KeyStatus;
        event IBusinessResearchEvents_DataDownloadEventHandler DataDownload;
    }
    [ComImport, Guid("85A6FBF6-B7A9-4729-9370-9B0076F1CAE2"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch), TypeLibType(TypeLibTypeFlags.FDispatchable)]
    public interface IChoicesEvents
    {
        /// <summary>
        /// DispId 201. The double parameter receives a VT_R8 argument.
        /// </summary>
        [DispId(201)]
        void KeyStatus(string key, int status, string user_serial_no, double time_offset);
        /// <summary>
        /// DispId 202. Here the second parameter is a string rather than an int, which is what
        /// separates the SN form from KeyStatus.
        /// </summary>
        [DispId(202)]
        void KeyStatusSN(string key, string sn, string user_serial_no, double time_offset);
    }
    /// <summary>
    /// Copies KeyStatus, including the trailing double.
    /// </summary>
    [ComVisible(false)]
    public delegate void IChoicesEvents_KeyStatusEventHandler(string key, int status, string user_serial_no, double time_offset);
    /// <summary>
    /// Copies KeyStatusSN.
    /// </summary>
    [ComVisible(false)]
    public delegate void IChoicesEvents_KeyStatusSNEventHandler(string key, string sn, string user_serial_no, double time_offset);
    /// <summary>
    /// Names IChoicesEvents_EventProvider as the provider.
    /// </summary>
    [ComEventInterface(typeof(IChoicesEvents), typeof(IChoicesEvents_EventProvider)), TypeLibType(TypeLibTypeFlags.FHidden)]
    public interface IChoicesEvents_Event
    {
        /// <summary>
        /// Served by the provider's explicit KeyStatus accessor.
        /// </summary>
        event IChoicesEvents_KeyStatusEventHandler KeyStatus;
        /// <summary>
        /// Served by the provider's explicit KeyStatusSN accessor.
        /// </summary>
        event IChoicesEvents_KeyStatusSNEventHandler KeyStatusSN;
    }
    /// <summary>
    /// A dispinterface with a single member.
    /// </summary>
    [ComImport, Guid("01E8A536-B162-414F-AE0F-DE1A82692407"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch), TypeLibType(TypeLibTypeFlags.FDispatchable)]
    public interface IClozeEvents
    {
        /// <summary>
        /// DispId 201. Unlike IChoicesEvents.KeyStatus, the third parameter is a string and the
        /// fourth a double.
        /// </summary>
        [DispId(201)]
        void KeyStatus(string percent, int Signals, string Message, double Face);
    }
    /// <summary>
    /// Copies KeyStatus.
    /// </summary>
    [ComVisible(false)]
    public delegate void IClozeEvents_KeyStatusEventHandler(string percent, int Signals, string Message, double Face);
    /// <summary>
    /// Names IClozeEvents_EventProvider as the provider.
    /// </summary>
    [ComEventInterface(typeof(IClozeEvents), typeof(IClozeEvents_EventProvider)), TypeLibType(TypeLibTypeFlags.FHidden)]
    public interface IClozeEvents_Event
    {
        /// <summary>
        /// The only event of this interface.
        /// </summary>
        event IClozeEvents_KeyStatusEventHandler KeyStatus;
    }
    /// <summary>
    /// A dispinterface with three members, fired by DispId.
    /// </summary>
    [ComImport, Guid("93F25697-C66A-4A1E-95AF-6C2C8891F860"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch), TypeLibType(TypeLibTypeFlags.FDispatchable)]
    public interface IDataCaptureEvents
    {
        /// <summary>
        /// DispId 201. It takes two ints.
        /// </summary>
        [DispId(201)]
        void ResetCaptureStatus(int a, int b);
        /// <summary>
        /// DispId 202. It takes two ints and a string.
        /// </summary>
        [DispId(202)]
        void DirectTransfer(int a, int b, string c);
        /// <summary>
        /// DispId 203. It takes three ints and a string.
        /// </summary>
        [DispId(203)]
        void TimeTransfer(int a, int b, int c, string d);
    }
    /// <summary>
    /// Copies ResetCaptureStatus.
    /// </summary>
    [ComVisible(false)]
    public delegate void IDataCaptureEvents_ResetCaptureStatusEventHandler(int a, int b);
    /// <summary>
    /// Copies DirectTransfer.
    /// </summary>
    [ComVisible(false)]
    public delegate void IDataCaptureEvents_DirectTransferEventHandler(int a, int b, string c);
    /// <summary>
    /// Copies TimeTransfer.
    /// </summary>
    [ComVisible(false)]
    public delegate void IDataCaptureEvents_TimeTransferEventHandler(int a, int b, int c, string d);
    /// <summary>
    /// Names IDataCaptureEvents_EventProvider as the provider.
    /// </summary>
    [ComEventInterface(typeof(IDataCaptureEvents), typeof(IDataCaptureEvents_EventProvider)), TypeLibType(TypeLibTypeFlags.FHidden)]
    public interface IDataCaptureEvents_Event
    {
        event IDataCaptureEvents_ResetCaptureStatusEventHandler ResetCaptureStatus;
        event IDataCaptureEvents_DirectTransferEventHandler DirectTransfer;
        event IDataCaptureEvents_TimeTransferEventHandler TimeTransfer;
    }
    /// <summary>
    /// A dispinterface with four members, ids 201 to 204.
    /// </summary>
    [ComImport, Guid("057F79A6-9AFC-42F3-99CC-35D2A2300E9B"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch), TypeLibType(TypeLibTypeFlags.FDispatchable)]
    public interface IDeskBrandEvents
    {
        /// <summary>
        /// DispId 201. It takes three ints and a string.
        /// </summary>
        [DispId(201)]
        void LampSwitchStatus(int desk_no, int num, int status, string receiver);
        /// <summary>
        /// DispId 202. It has the same shape as LampSwitchStatus, so only the id decides which
        /// handler runs.
        /// </summary>
        [DispId(202)]
        void LampConfig(int desk_no, int num, int config, string receiver);
        /// <summary>
        /// DispId 203. It takes two ints.
        /// </summary>
        [DispId(203)]
        void TimeStatus(int desk_no, int time);
        /// <summary>
        /// DispId 204. It takes two ints.
        /// </summary>
        [DispId(204)]
        void ScoreStatus(int desk_no, int score);
    }
    /// <summary>
    /// Copies LampSwitchStatus.
    /// </summary>
    [ComVisible(false)]
    public delegate void IDeskBrandEvents_LampSwitchStatusEventHandler(int desk_no, int num, int status, string receiver);
    /// <summary>
    /// Copies LampConfig.
    /// </summary>
    [ComVisible(false)]
    public delegate void IDeskBrandEvents_LampConfigEventHandler(int desk_no, int num, int config, string receiver);
    /// <summary>
    /// Copies TimeStatus.
    /// </summary>
    [ComVisible(false)]
    public delegate void IDeskBrandEvents_TimeStatusEventHandler(int desk_no, int time);
    /// <summary>
    /// Copies ScoreStatus.
    /// </summary>
    [ComVisible(false)]
    public delegate void IDeskBrandEvents_ScoreStatusEventHandler(int desk_no, int score);
    /// <summary>
    /// Names IDeskBrandEvents_EventProvider as the provider.
    /// </summary>
    [ComEventInterface(typeof(IDeskBrandEvents), typeof(IDeskBrandEvents_EventProvider)), TypeLibType(TypeLibTypeFlags.FHidden)]
    public interface IDeskBrandEvents_Event
    {
        /// <summary>
        /// Forwarded to add_LampSwitchStatus by the provider.
        /// </summary>
        event IDeskBrandEvents_LampSwitchStatusEventHandler LampSwitchStatus;
        /// <summary>
        /// Forwarded to add_LampConfig.
        /// </summary>
        event IDeskBrandEvents_LampConfigEventHandler LampConfig;
        /// <summary>
        /// Forwarded to add_TimeStatus.
        /// </summary>
        event IDeskBrandEvents_TimeStatusEventHandler TimeStatus;
        /// <summary>
        /// Forwarded to add_ScoreStatus.
        /// </summary>
        event IDeskBrandEvents_ScoreStatusEventHandler ScoreStatus;
    }
    /// <summary>
    /// A dispinterface with four members.
    /// </summary>
    [ComImport, Guid("58D2925C-342F-4BB7-A805-24DA6AA68F91"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch), TypeLibType(TypeLibTypeFlags.FDispatchable)]
    public interface IElectionEvents
    {
        /// <summary>
        /// DispId 201. It takes a string, two ints and a string.
        /// </summary>
        [DispId(201)]
        void KeyStatus(string percent, int SignalStrength, int Beep, string nowPage);
        /// <summary>
        /// DispId 202. It has the same shape as IBatchEvaluationEvents.DataDownload.
        /// </summary>
        [DispId(202)]
        void DataDownload(int lastProgressValue, int MaxProgressValue, string Name);
        /// <summary>
        /// DispId 203. It takes a string, two ints and a string.
        /// </summary>
        [DispId(203)]
        void Elector(string nowPage, int totalPage, int nowItem, string itemName);
        /// <summary>
        /// DispId 204. It has six parameters: a string, three ints, then two strings.
        /// </summary>
        [DispId(204)]
        void Referrer(string nowPage, int nowItem, int ElectorType, int referrorPage, string itemName, string bunName);
    }
    /// <summary>
    /// Copies KeyStatus.
    /// </summary>
    [ComVisible(false)]
    public delegate void IElectionEvents_KeyStatusEventHandler(string percent, int SignalStrength, int Beep, string nowPage);
    /// <summary>
    /// Copies DataDownload.
    /// </summary>
    [ComVisible(false)]
    public delegate void IElectionEvents_DataDownloadEventHandler(int lastProgressValue, int MaxProgressValue, string Name);
    /// <summary>
    /// Copies Elector.
    /// </summary>
    [ComVisible(false)]
    public delegate void IElectionEvents_ElectorEventHandler(string nowPage, int totalPage, int nowItem, string itemName);
    /// <summary>
    /// Copies Referrer, all six parameters in order.
    /// </summary>
    [ComVisible(false)]
    public delegate void IElectionEvents_ReferrerEventHandler(string nowPage, int nowItem, int ElectorType, int referrorPage, string itemName, string bunName);
    /// <summary>
    /// Names IElectionEvents_EventProvider as the provider.
    /// </summary>
    [ComEventInterface(typeof(IElectionEvents), typeof(IElectionEvents_EventProvider)), TypeLibType(TypeLibTypeFlags.FHidden)]
    public interface IElectionEvents_Event
    {
        event IElectionEvents_KeyStatusEventHandler KeyStatus;
        event IElectionEvents_DataDownloadEventHandler DataDownload;
        event IElectionEvents_ElectorEventHandler Elector;
        event IElectionEvents_ReferrerEventHandler Referrer;
    }
    /// <summary>
    /// A dispinterface with three members.
    /// </summary>
    [ComImport, Guid("6A1F173C-DEEA-4D40-B304-0A2A77C67FA0"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch), TypeLibType(TypeLibTypeFlags.FDispatchable)]
    public interface IEvaluationEvents
    {
        /// <summary>
        /// DispId 201. It has three parameters, one fewer than the KeyStatus members of most other
        /// sources here.
        /// </summary>
        [DispId(201)]
        void KeyStatus(string sequence, int status, string message);
        /// <summary>
        /// DispId 202. It takes two ints and a string.
        /// </summary>
        [DispId(202)]
        void DataDownload(int downloaded, int total, string message);
        /// <summary>
        /// DispId 203. It takes three strings and a double.
        /// </summary>
        [DispId(203)]
        void KeyStatusSN(string sequence, string SN, string message, double progress);
    }
    /// <summary>
    /// Copies KeyStatus with its three parameters.
    /// </summary>
    [ComVisible(false)]
    public delegate void IEvaluationEvents_KeyStatusEventHandler(string sequence, int status, string message);
    /// <summary>
    /// Copies DataDownload.
    /// </summary>
    [ComVisible(false)]
    public delegate void IEvaluationEvents_DataDownloadEventHandler(int downloaded, int total, string message);
    /// <summary>
    /// Copies KeyStatusSN.
    /// </summary>
    [ComVisible(false)]
    public delegate void IEvaluationEvents_KeyStatusSNEventHandler(string sequence, string SN, string message, double progress);
    /// <summary>
    /// Names IEvaluationEvents_EventProvider as the provider.
    /// </summary>
    [ComEventInterface(typeof(IEvaluationEvents), typeof(IEvaluationEvents_EventProvider)), TypeLibType(TypeLibTypeFlags.FHidden)]
    public interface IEvaluationEvents_Event
    {
        event IEvaluationEvents_KeyStatusEventHandler KeyStatus;
        event IEvaluationEvents_DataDownloadEventHandler DataDownload;
        event IEvaluationEvents_KeyStatusSNEventHandler KeyStatusSN;
    }
    /// <summary>
    /// A dispinterface with one member.
    /// </summary>
    [ComImport, Guid("03D3C5EE-C02A-4F02-A2FB-45C7DF1443DF"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch), TypeLibType(TypeLibTypeFlags.FDispatchable)]
    public interface IEvaluationRuleExplainEvents
    {
        /// <summary>
        /// DispId 201. It takes two ints and a string.
        /// </summary>
        [DispId(201)]
        void DataDownload(int downloaded, int total, string message);
    }
    /// <summary>
    /// Copies DataDownload.
    /// </summary>
    [ComVisible(false)]
    public delegate void IEvaluationRuleExplainEvents_DataDownloadEventHandler(int downloaded, int total, string message);
    /// <summary>
    /// Names IEvaluationRuleExplainEvents_EventProvider as the provider.
    /// </summary>
    [ComEventInterface(typeof(IEvaluationRuleExplainEvents), typeof(IEvaluationRuleExplainEvents_EventProvider)), TypeLibType(TypeLibTypeFlags.FHidden)]
    public interface IEvaluationRuleExplainEvents_Event
    {
        event IEvaluationRuleExplainEvents_DataDownloadEventHandler DataDownload;
    }
    /// <summary>
    /// A dispinterface with five members, ids 201 to 205.
    /// </summary>
    [ComImport, Guid("4F315827-8BF3-5514-9A0E-24C7FEBFC200"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch), TypeLibType(TypeLibTypeFlags.FDispatchable)]
    public interface IExaminationEvents
    {
        /// <summary>
        /// DispId 201. It takes a string followed by five ints.
        /// </summary>
        [DispId(201)]
        void ExamProgress(string strCourseNum, int nUnit, int nExam, int nExamProcess, int nTotalProcess, int nClassNum);
        /// <summary>
        /// DispId 202. The last parameter is object, so the VARIANT's content arrives converted to
        /// a managed value whose runtime type depends on what the server put in it. A handler
        /// should test the type before casting.
        /// </summary>
        [DispId(202)]
        void ExamResult(int nExamProcess, int nTotalProcess, string strExamSerial, object strCheckResult);
        /// <summary>
        /// DispId 203. It takes a single int.
        /// </summary>
        [DispId(203)]
        void ClearCounter(int RemainNum);
        /// <summary>
        /// DispId 204. The VARIANT_BOOL argument is converted to bool.
        /// </summary>
        [DispId(204)]
        void SubmittedAdvance(int SeatNum, bool Result);
        /// <summary>
        /// DispId 205. It takes two strings, an int, a string and a double.
        /// </summary>
        [DispId(205)]
        void SubmittedDataSN(string strCourseNum, string strSetNum, int SeatNum, string strIndexNum, double TimeTag);
    }
    /// <summary>
    /// Copies ExamProgress.
    /// </summary>
    [ComVisible(false)]
    public delegate void IExaminationEvents_ExamProgressEventHandler(string strCourseNum, int nUnit, int nExam, int nExamProcess, int nTotalProcess, int nClassNum);
    /// <summary>
    /// Copies ExamResult, including the object parameter.
    /// </summary>
    [ComVisible(false)]
    public delegate void IExaminationEvents_ExamResultEventHandler(int nExamProcess, int nTotalProcess, string strExamSerial, object strCheckResult);
    /// <summary>
    /// Copies ClearCounter.
    /// </summary>
    [ComVisible(false)]
    public delegate void IExaminationEvents_ClearCounterEventHandler(int RemainNum);
    /// <summary>
    /// Copies SubmittedAdvance.
    /// </summary>
    [ComVisible(false)]
    public delegate void IExaminationEvents_SubmittedAdvanceEventHandler(int SeatNum, bool Result);
    /// <summary>
    /// Copies SubmittedDataSN.
    /// </summary>
    [ComVisible(false)]
    public delegate void IExaminationEvents_SubmittedDataSNEventHandler(string strCourseNum, string strSetNum, int SeatNum, string strIndexNum, double TimeTag);
    /// <summary>
    /// Names IExaminationEvents_EventProvider as the provider. This interface lists four events.
    /// </summary>
    [ComEventInterface(typeof(IExaminationEvents), typeof(IExaminationEvents_EventProvider)), TypeLibType(TypeLibTypeFlags.FHidden)]
    public interface IExaminationEvents_Event
    {
        event IExaminationEvents_ExamProgressEventHandler ExamProgress;
        event IExaminationEvents_ExamResultEventHandler ExamResult;
        event IExaminationEvents_SubmittedAdvanceEventHandler SubmittedAdvance;
        event IExaminationEvents_SubmittedDataSNEventHandler SubmittedDataSN;
    }
    /// <summary>
    /// A dispinterface with one member.
    /// </summary>
    [ComImport, Guid("2D6BF501-0DE5-4173-A566-1A5744F9E2A9"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch), TypeLibType(TypeLibTypeFlags.FDispatchable)]
    public interface IFileDownloadEvents
    {
        /// <summary>
        /// DispId 201. Both leading parameters are plain ints and the last is a string.
        /// </summary>
        [DispId(201)]
        void DataDownload(int pData, int lcData, string chFileToken);
    }
    /// <summary>
    /// Copies DataDownload.
    /// </summary>
    [ComVisible(false)]
    public delegate void IFileDownloadEvents_DataDownloadEventHandler(int pData, int lcData, string chFileToken);
    /// <summary>
    /// Names IFileDownloadEvents_EventProvider as the provider.
    /// </summary>
    [ComEventInterface(typeof(IFileDownloadEvents), typeof(IFileDownloadEvents_EventProvider)), TypeLibType(TypeLibTypeFlags.FHidden)]
    public interface IFileDownloadEvents_Event
    {
        event IFileDownloadEvents_DataDownloadEventHandler DataDownload;
    }
    /// <summary>
    /// A dispinterface with two members.
    /// </summary>
    [ComImport, Guid("F7314539-DF1D-5596-B969-2A310DC0C972"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch), TypeLibType(TypeLibTypeFlags.FDispatchable)]
    public interface IGradeEvents
    {
        /// <summary>
        /// DispId 201. It takes a string, an int and a string.
        /// </summary>
        [DispId(201)]
        void KeyStatus(string keyState, int number, string index);
        /// <summary>
        /// DispId 202. It takes three strings and a double.
        /// </summary>
        [DispId(202)]
        void KeyStatusSN(string keyState, string keyNum, string indexNum, double timeTag);
    }
    /// <summary>
    /// Copies KeyStatus.
    /// </summary>
    [ComVisible(false)]
    public delegate void IGradeEvents_KeyStatusEventHandler(string keyState, int number, string index);
    /// <summary>
    /// Copies KeyStatusSN.
    /// </summary>
    [ComVisible(false)]
    public delegate void IGradeEvents_KeyStatusSNEventHandler(string keyState, string keyNum, string indexNum, double timeTag);
    /// <summary>
    /// Names IGradeEvents_EventProvider as the provider.
    /// </summary>
    [ComEventInterface(typeof(IGradeEvents), typeof(IGradeEvents_EventProvider)), TypeLibType(TypeLibTypeFlags.FHidden)]
    public interface IGradeEvents_Event
    {
        event IGradeEvents_KeyStatusEventHandler KeyStatus;
        event IGradeEvents_KeyStatusSNEventHandler KeyStatusSN;
    }
    /// <summary>
    /// A dispinterface with two members.
    /// </summary>
    [ComImport, Guid("7E9CC658-A12A-52A9-ACA3-15F59C384419"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch), TypeLibType(TypeLibTypeFlags.FDispatchable)]
    public interface IHardwareMonitorEvents
    {
        /// <summary>
        /// DispId 201. It has six parameters, with a double in the fifth position.
        /// </summary>
        [DispId(201)]
        void KeyStatus(string baseTag, int keyId, int mode, int status, double time, int value);
        /// <summary>
        /// DispId 202. It has seven parameters; the SN form swaps the int key for a string and adds
        /// a trailing double.
        /// </summary>
        [DispId(202)]
        void KeyStatusSN(string baseTag, string keySN, int mode, int status, double time, int value, double timeStamp);
    }
    /// <summary>
    /// Copies KeyStatus.
    /// </summary>
    [ComVisible(false)]
    public delegate void IHardwareMonitorEvents_KeyStatusEventHandler(string baseTag, int keyId, int mode, int status, double time, int value);
    /// <summary>
    /// Copies KeyStatusSN.
    /// </summary>
    [ComVisible(false)]
    public delegate void IHardwareMonitorEvents_KeyStatusSNEventHandler(string baseTag, string keySN, int mode, int status, double time, int value, double timeStamp);
    /// <summary>
    /// Names IHardwareMonitorEvents_EventProvider, whose explicit accessors appear below.
    /// </summary>
    [ComEventInterface(typeof(IHardwareMonitorEvents), typeof(IHardwareMonitorEvents_EventProvider)), TypeLibType(TypeLibTypeFlags.FHidden)]
    public interface IHardwareMonitorEvents_Event
    {
        event IHardwareMonitorEvents_KeyStatusEventHandler KeyStatus;
        event IHardwareMonitorEvents_KeyStatusSNEventHandler KeyStatusSN;
    }
    /// <summary>
    /// A dispinterface with four members.
    /// </summary>
    [ComImport, Guid("08FA1EFC-3A7C-527B-A0C2-8D7CB6D65786"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch), TypeLibType(TypeLibTypeFlags.FDispatchable)]
    public interface IHardwareTestEvents
    {
        /// <summary>
        /// DispId 201. It takes a string, an int and a string.
        /// </summary>
        [DispId(201)]
        void KeyTestStatus(string baseTag, int keyId, string status);
        /// <summary>
        /// DispId 202. It has the same shape as IHardwareMonitorEvents.KeyStatus.
        /// </summary>
        [DispId(202)]
        void KeyMonitorStatus(string baseTag, int keyId, int mode, int status, double time, int value);
        /// <summary>
        /// DispId 203. It takes three strings and a double.
        /// </summary>
        [DispId(203)]
        void KeyTestStatusSN(string baseTag, string keySN, string status, double time);
        /// <summary>
        /// DispId 204. It has the same seven-parameter shape as IHardwareMonitorEvents.KeyStatusSN.
        /// </summary>
        [DispId(204)]
        void KeyMonitorStatusSN(string baseTag, string keySN, int mode, int status, double time, int value, double timeStamp);
    }
    /// <summary>
    /// Copies KeyTestStatus.
    /// </summary>
    [ComVisible(false)]
    public delegate void IHardwareTestEvents_KeyTestStatusEventHandler(string baseTag, int keyId, string status);
    /// <summary>
    /// Copies KeyMonitorStatus.
    /// </summary>
    [ComVisible(false)]
    public delegate void IHardwareTestEvents_KeyMonitorStatusEventHandler(string baseTag, int keyId, int mode, int status, double time, int value);
    /// <summary>
    /// Copies KeyTestStatusSN.
    /// </summary>
    [ComVisible(false)]
    public delegate void IHardwareTestEvents_KeyTestStatusSNEventHandler(string baseTag, string keySN, string status, double time);
    /// <summary>
    /// Copies KeyMonitorStatusSN.
    /// </summary>
    [ComVisible(false)]
    public delegate void IHardwareTestEvents_KeyMonitorStatusSNEventHandler(string baseTag, string keySN, int mode, int status, double time, int value, double timeStamp);
    /// <summary>
    /// Names IHardwareTestEvents_EventProvider as the provider.
    /// </summary>
    [ComEventInterface(typeof(IHardwareTestEvents), typeof(IHardwareTestEvents_EventProvider)), TypeLibType(TypeLibTypeFlags.FHidden)]
    public interface IHardwareTestEvents_Event
    {
        event IHardwareTestEvents_KeyTestStatusEventHandler KeyTestStatus;
        event IHardwareTestEvents_KeyMonitorStatusEventHandler KeyMonitorStatus;
        event IHardwareTestEvents_KeyTestStatusSNEventHandler KeyTestStatusSN;
        event IHardwareTestEvents_KeyMonitorStatusSNEventHandler KeyMonitorStatusSN;
    }
    /// <summary>
    /// A dispinterface with two members.
    /// </summary>
    [ComImport, Guid("90E0F30D-8F09-5104-BC60-737C93106731"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch), TypeLibType(TypeLibTypeFlags.FDispatchable)]
    public interface IHomeworkEvents
    {
        /// <summary>
        /// DispId 201. The last parameter is object, holding whatever the VARIANT carried.
        /// </summary>
        [DispId(201)]
        void HomeworkResult(int roomid, int memberid, string memberNumber, object ansObj);
        /// <summary>
        /// DispId 202. It takes two ints and a string.
        /// </summary>
        [DispId(202)]
        void DataDownload(int roomid, int memberid, string memberNumber);
    }
    /// <summary>
    /// Copies HomeworkResult.
    /// </summary>
    [ComVisible(false)]
    public delegate void IHomeworkEvents_HomeworkResultEventHandler(int roomid, int memberid, string memberNumber, object ansObj);
    /// <summary>
    /// Copies DataDownload.
    /// </summary>
    [ComVisible(false)]
    public delegate void IHomeworkEvents_DataDownloadEventHandler(int roomid, int memberid, string memberNumber);
    /// <summary>
    /// Names IHomeworkEvents_EventProvider as the provider.
    /// </summary>
    [ComEventInterface(typeof(IHomeworkEvents), typeof(IHomeworkEvents_EventProvider)), TypeLibType(TypeLibTypeFlags.FHidden)]
    public interface IHomeworkEvents_Event
    {
        event IHomeworkEvents_HomeworkResultEventHandler HomeworkResult;
        event IHomeworkEvents_DataDownloadEventHandler DataDownload;
    }
    /// <summary>
    /// A dispinterface with six members, ids 201 to 206.
    /// </summary>
    [ComImport, Guid("2C62580F-1005-4DBB-9B73-FF3CD5CE7A73"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch), TypeLibType(TypeLibTypeFlags.FDispatchable)]
    public interface IKeypadManageEvents
    {
        /// <summary>
        /// DispId 201. It takes two ints.
        /// </summary>
        [DispId(201)]
        void KeyConfig(int nKeyID, int nChannel);
        /// <summary>
        /// DispId 202. It takes four ints and a string.
        /// </summary>
        [DispId(202)]
        void KeyModelInfo(int nKeyID, int nDeviceClass, int nHardwareVersion, int nSoftwareVersion, string bsPowerVoltage);
        /// <summary>
        /// DispId 203. It takes five ints.
        /// </summary>
        [DispId(203)]
        void KeyCommTest(int nKeyID, int nChannel, int nSignalStrength, int nSignalStrengthRange, int nSignalStatus);
        /// <summary>
        /// DispId 204. It takes three ints.
        /// </summary>
        [DispId(204)]
        void KeyConfigMatchMode(int nKeyID, int nChannel, int nMatchMode);
        /// <summary>
        /// DispId 205. It takes an int and a string.
        /// </summary>
        [DispId(205)]
        void KeyStudentName(int nKeyID, string bsStudentName);
        /// <summary>
        /// DispId 206. The member name KeyStudnetID is what the delegate, the event and the
        /// provider accessor all repeat, so renaming it breaks every one of them.
        /// </summary>
        [DispId(206)]
        void KeyStudnetID(int nKeyID, string bsStudentID);
    }
    /// <summary>
    /// Copies KeyConfig.
    /// </summary>
    [ComVisible(false)]
    public delegate void IKeypadManageEvents_KeyConfigEventHandler(int nKeyID, int nChannel);
    /// <summary>
    /// Copies KeyModelInfo.
    /// </summary>
    [ComVisible(false)]
    public delegate void IKeypadManageEvents_KeyModelInfoEventHandler(int nKeyID, int nDeviceClass, int nHardwareVersion, int nSoftwareVersion, string bsPowerVoltage);
    /// <summary>
    /// Copies KeyCommTest.
    /// </summary>
    [ComVisible(false)]
    public delegate void IKeypadManageEvents_KeyCommTestEventHandler(int nKeyID, int nChannel, int nSignalStrength, int nSignalStrengthRange, int nSignalStatus);
    /// <summary>
    /// Copies KeyConfigMatchMode.
    /// </summary>
    [ComVisible(false)]
    public delegate void IKeypadManageEvents_KeyConfigMatchModeEventHandler(int nKeyID, int nChannel, int nMatchMode);
    /// <summary>
    /// Copies KeyStudentName.
    /// </summary>
    [ComVisible(false)]
    public delegate void IKeypadManageEvents_KeyStudentNameEventHandler(int nKeyID, string bsStudentName);
    /// <summary>
    /// Copies KeyStudnetID.
    /// </summary>
    [ComVisible(false)]
    public delegate void IKeypadManageEvents_KeyStudnetIDEventHandler(int nKeyID, string bsStudentID);
    /// <summary>
    /// Names IKeypadManageEvents_EventProvider as the provider.
    /// </summary>
    [ComEventInterface(typeof(IKeypadManageEvents), typeof(IKeypadManageEvents_EventProvider)), TypeLibType(TypeLibTypeFlags.FHidden)]
    public interface IKeypadManageEvents_Event
    {
        event IKeypadManageEvents_KeyConfigEventHandler KeyConfig;
        event IKeypadManageEvents_KeyModelInfoEventHandler KeyModelInfo;
        event IKeypadManageEvents_KeyCommTestEventHandler KeyCommTest;
        event IKeypadManageEvents_KeyConfigMatchModeEventHandler KeyConfigMatchMode;
        event IKeypadManageEvents_KeyStudentNameEventHandler KeyStudentName;
        event IKeypadManageEvents_KeyStudnetIDEventHandler KeyStudnetID;
    }
    /// <summary>
    /// A dispinterface with two members.
    /// </summary>
    [ComImport, Guid("E1176CC8-FC07-409E-8416-38F716400809"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch), TypeLibType(TypeLibTypeFlags.FDispatchable)]
    public interface IMessageEvents
    {
        /// <summary>
        /// DispId 201. It takes two ints.
        /// </summary>
        [DispId(201)]
        void KeyStatus(int r, int key_status);
        /// <summary>
        /// DispId 202. It takes an int and a string.
        /// </summary>
        [DispId(202)]
        void ReceiveMessage(int r, string msg);
    }
    /// <summary>
    /// Copies KeyStatus.
    /// </summary>
    [ComVisible(false)]
    public delegate void IMessageEvents_KeyStatusEventHandler(int r, int key_status);
    /// <summary>
    /// Copies ReceiveMessage.
    /// </summary>
    [ComVisible(false)]
    public delegate void IMessageEvents_ReceiveMessageEventHandler(int r, string msg);
    /// <summary>
    /// Names IMessageEvents_EventProvider as the provider.
    /// </summary>
    [ComEventInterface(typeof(IMessageEvents), typeof(IMessageEvents_EventProvider)), TypeLibType(TypeLibTypeFlags.FHidden)]
    public interface IMessageEvents_Event
    {
        event IMessageEvents_KeyStatusEventHandler KeyStatus;
        event IMessageEvents_ReceiveMessageEventHandler ReceiveMessage;
    }
    /// <summary>
    /// A dispinterface with one member.
    /// </summary>
    [ComImport, Guid("B7F9D266-AC76-4D47-BCCB-82497F509A9D"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch), TypeLibType(TypeLibTypeFlags.FDispatchable)]
    public interface IMobileBaseManageEvents
    {
        /// <summary>
        /// DispId 201. The VARIANT_BOOL argument becomes a bool.
        /// </summary>
        [DispId(201)]
        void Enabled(int pArray, bool Status);
    }
    /// <summary>
    /// Copies Enabled.
    /// </summary>
    [ComVisible(false)]
    public delegate void IMobileBaseManageEvents_EnabledEventHandler(int pArray, bool Status);
    /// <summary>
    /// Names IMobileBaseManageEvents_EventProvider as the provider.
    /// </summary>
    [ComEventInterface(typeof(IMobileBaseManageEvents), typeof(IMobileBaseManageEvents_EventProvider)), TypeLibType(TypeLibTypeFlags.FHidden)]
    public interface IMobileBaseManageEvents_Event
    {
        event IMobileBaseManageEvents_EnabledEventHandler Enabled;
    }
    /// <summary>
    /// A dispinterface with two members.
    /// </summary>
    [ComImport, Guid("40E7D473-50E1-4A5E-A8E3-135387753FFF"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch), TypeLibType(TypeLibTypeFlags.FDispatchable)]
    public interface IMultipleAssessEvents
    {
        /// <summary>
        /// DispId 201. It has the same shape as IBatchScoreEvents.KeyStatus.
        /// </summary>
        [DispId(201)]
        void KeyStatus(string sequence, int status, int index, string message);
        /// <summary>
        /// DispId 202. It takes two ints and a string.
        /// </summary>
        [DispId(202)]
        void DataDownload(int downloaded, int total, string message);
    }
    /// <summary>
    /// Copies KeyStatus.
    /// </summary>
    [ComVisible(false)]
    public delegate void IMultipleAssessEvents_KeyStatusEventHandler(string sequence, int status, int index, string message);
    /// <summary>
    /// Copies DataDownload.
    /// </summary>
    [ComVisible(false)]
    public delegate void IMultipleAssessEvents_DataDownloadEventHandler(int downloaded, int total, string message);
    /// <summary>
    /// Names IMultipleAssessEvents_EventProvider as the provider.
    /// </summary>
    [ComEventInterface(typeof(IMultipleAssessEvents), typeof(IMultipleAssessEvents_EventProvider)), TypeLibType(TypeLibTypeFlags.FHidden)]
    public interface IMultipleAssessEvents_Event
    {
        event IMultipleAssessEvents_KeyStatusEventHandler KeyStatus;
        event IMultipleAssessEvents_DataDownloadEventHandler DataDownload;
    }
    /// <summary>
    /// A dispinterface with two members.
    /// </summary>
    [ComImport, Guid("10CDF9B9-E824-4135-B41A-13E88FB10011"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch), TypeLibType(TypeLibTypeFlags.FDispatchable)]
    public interface INumberEvents
    {
        /// <summary>
        /// DispId 201. It takes a string, an int, a string and a double.
        /// </summary>
        [DispId(201)]
        void KeyStatus(string sequence, int status, string message, double progress);
        /// <summary>
        /// DispId 202. It has the same shape as IEvaluationEvents.KeyStatusSN.
        /// </summary>
        [DispId(202)]
        void KeyStatusSN(string sequence, string SN, string message, double progress);
    }
    /// <summary>
    /// Copies KeyStatus.
    /// </summary>
    [ComVisible(false)]
    public delegate void INumberEvents_KeyStatusEventHandler(string sequence, int status, string message, double progress);
    /// <summary>
    /// Copies KeyStatusSN.
    /// </summary>
    [ComVisible(false)]
    public delegate void INumberEvents_KeyStatusSNEventHandler(string sequence, string SN, string message, double progress);
    /// <summary>
    /// Names INumberEvents_EventProvider as the provider.
    /// </summary>
    [ComEventInterface(typeof(INumberEvents), typeof(INumberEvents_EventProvider)), TypeLibType(TypeLibTypeFlags.FHidden)]
    public interface INumberEvents_Event
    {
        event INumberEvents_KeyStatusEventHandler KeyStatus;
        event INumberEvents_KeyStatusSNEventHandler KeyStatusSN;
    }
    /// <summary>
    /// A dispinterface with two members.
    /// </summary>
    [ComImport, Guid("1AE105D0-CD49-4AC3-854D-DFA328E2EAD0"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch), TypeLibType(TypeLibTypeFlags.FDispatchable)]
    public interface IRequestEvents
    {
        /// <summary>
        /// DispId 201. It takes a string and three ints.
        /// </summary>
        [DispId(201)]
        void KeyStatus(string keyState, int number, int studentNum, int remainNum);
        /// <summary>
        /// DispId 202. It takes a string, two ints and a string.
        /// </summary>
        [DispId(202)]
        void ChairControl(string issueType, int nCanel, int nChairNum, string sDistribSerial);
    }
    /// <summary>
    /// Copies KeyStatus.
    /// </summary>
    [ComVisible(false)]
    public delegate void IRequestEvents_KeyStatusEventHandler(string keyState, int number, int studentNum, int remainNum);
    /// <summary>
    /// Copies ChairControl.
    /// </summary>
    [ComVisible(false)]
    public delegate void IRequestEvents_ChairControlEventHandler(string issueType, int nCanel, int nChairNum, string sDistribSerial);
    /// <summary>
    /// Names IRequestEvents_EventProvider as the provider.
    /// </summary>
    [ComEventInterface(typeof(IRequestEvents), typeof(IRequestEvents_EventProvider)), TypeLibType(TypeLibTypeFlags.FHidden)]
    public interface IRequestEvents_Event
    {
        event IRequestEvents_KeyStatusEventHandler KeyStatus;
        event IRequestEvents_ChairControlEventHandler ChairControl;
    }
    /// <summary>
    /// A dispinterface with two members.
    /// </summary>
    [ComImport, Guid("E486643C-C706-42C7-A9D2-23C8C4B56C16"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch), TypeLibType(TypeLibTypeFlags.FDispatchable)]
    public interface IRushAnswerEvents
    {
        /// <summary>
        /// DispId 201. It takes a string, an int, a string and a double.
        /// </summary>
        [DispId(201)]
        void KeyStatus(string bsKeyID, int nClass, string bsPowerCharge, double dbScore);
        /// <summary>
        /// DispId 202. It takes three strings and a double.
        /// </summary>
        [DispId(202)]
        void KeyStatusSN(string bsSerialNumber, string bsKeyNumber, string bsPowerCharge, double pScore);
    }
    /// <summary>
    /// Copies KeyStatus.
    /// </summary>
    [ComVisible(false)]
    public delegate void IRushAnswerEvents_KeyStatusEventHandler(string bsKeyID, int nClass, string bsPowerCharge, double dbScore);
    /// <summary>
    /// Copies KeyStatusSN.
    /// </summary>
    [ComVisible(false)]
    public delegate void IRushAnswerEvents_KeyStatusSNEventHandler(string bsSerialNumber, string bsKeyNumber, string bsPowerCharge, double pScore);
    /// <summary>
    /// Names IRushAnswerEvents_EventProvider as the provider.
    /// </summary>
    [ComEventInterface(typeof(IRushAnswerEvents), typeof(IRushAnswerEvents_EventProvider)), TypeLibType(TypeLibTypeFlags.FHidden)]
    public interface IRushAnswerEvents_Event
    {
        event IRushAnswerEvents_KeyStatusEventHandler KeyStatus;
        event IRushAnswerEvents_KeyStatusSNEventHandler KeyStatusSN;
    }
    /// <summary>
    /// A dispinterface with four members.
    /// </summary>
    [ComImport, Guid("416A1B50-8F0B-451D-A839-C61C66F0EEF6"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch), TypeLibType(TypeLibTypeFlags.FDispatchable)]
    public interface IScoreEvents
    {
        /// <summary>
        /// DispId 201. It has the same shape as IRushAnswerEvents.KeyStatus.
        /// </summary>
        [DispId(201)]
        void KeyStatus(string bsKeyID, int nClass, string bsPowerCharge, double dbScore);
        /// <summary>
        /// DispId 202. It takes two ints.
        /// </summary>
        [DispId(202)]
        void KeyCleanRecord(int nKeyID, int nResult);
        /// <summary>
        /// DispId 203. It takes a string, two ints and a string.
        /// </summary>
        [DispId(203)]
        void KeyBatchStatus(string bsKeyID, int nClass, int nStatus, string bsPowerCharge);
        /// <summary>
        /// DispId 204. It is declared last, although KeyStatusSN has id 202 in most other sources;
        /// here its id is 204.
        /// </summary>
        [DispId(204)]
        void KeyStatusSN(string bsSerialNumber, string bsKeyNumber, string bsPowerCharge, double pScore);
    }
    /// <summary>
    /// Copies KeyStatus.
    /// </summary>
    [ComVisible(false)]
    public delegate void IScoreEvents_KeyStatusEventHandler(string bsKeyID, int nClass, string bsPowerCharge, double dbScore);
    /// <summary>
    /// Copies KeyCleanRecord.
    /// </summary>
    [ComVisible(false)]
    public delegate void IScoreEvents_KeyCleanRecordEventHandler(int nKeyID, int nResult);
    /// <summary>
    /// Copies KeyBatchStatus.
    /// </summary>
    [ComVisible(false)]
    public delegate void IScoreEvents_KeyBatchStatusEventHandler(string bsKeyID, int nClass, int nStatus, string bsPowerCharge);
    /// <summary>
    /// Copies KeyStatusSN.
    /// </summary>
    [ComVisible(false)]
    public delegate void IScoreEvents_KeyStatusSNEventHandler(string bsSerialNumber, string bsKeyNumber, string bsPowerCharge, double pScore);
    /// <summary>
    /// Names IScoreEvents_EventProvider as the provider.
    /// </summary>
    [ComEventInterface(typeof(IScoreEvents), typeof(IScoreEvents_EventProvider)), TypeLibType(TypeLibTypeFlags.FHidden)]
    public interface IScoreEvents_Event
    {
        event IScoreEvents_KeyStatusEventHandler KeyStatus;
        event IScoreEvents_KeyCleanRecordEventHandler KeyCleanRecord;
        event IScoreEvents_KeyBatchStatusEventHandler KeyBatchStatus;
        event IScoreEvents_KeyStatusSNEventHandler KeyStatusSN;
    }
    /// <summary>
    /// A dispinterface with one member.
    /// </summary>
    [ComImport, Guid("59CC880D-6426-4692-9660-58A95026CC26"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch), TypeLibType(TypeLibTypeFlags.FDispatchable)]
    public interface IScoreRuleExplainEvents
    {
        /// <summary>
        /// DispId 201. It takes two ints and a string.
        /// </summary>
        [DispId(201)]
        void DataDownload(int nStyle, int nResult, string bsMessage);
    }
    /// <summary>
    /// Copies DataDownload.
    /// </summary>
    [ComVisible(false)]
    public delegate void IScoreRuleExplainEvents_DataDownloadEventHandler(int nStyle, int nResult, string bsMessage);
    /// <summary>
    /// Names IScoreRuleExplainEvents_EventProvider as the provider.
    /// </summary>
    [ComEventInterface(typeof(IScoreRuleExplainEvents), typeof(IScoreRuleExplainEvents_EventProvider)), TypeLibType(TypeLibTypeFlags.FHidden)]
    public interface IScoreRuleExplainEvents_Event
    {
        event IScoreRuleExplainEvents_DataDownloadEventHandler DataDownload;
    }
    /// <summary>
    /// A dispinterface with one member.
    /// </summary>
    [ComImport, Guid("5125A354-48CA-4951-9CC0-87E6340FD99D"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch), TypeLibType(TypeLibTypeFlags.FDispatchable)]
    public interface ISelfExerciseEvents
    {
        /// <summary>
        /// DispId 201. It takes two ints and a string.
        /// </summary>
        [DispId(201)]
        void DataDownload(int type, int count, string msg);
    }
    /// <summary>
    /// Copies DataDownload.
    /// </summary>
    [ComVisible(false)]
    public delegate void ISelfExerciseEvents_DataDownloadEventHandler(int type, int count, string msg);
    /// <summary>
    /// Names ISelfExerciseEvents_EventProvider as the provider.
    /// </summary>
    [ComEventInterface(typeof(ISelfExerciseEvents), typeof(ISelfExerciseEvents_EventProvider)), TypeLibType(TypeLibTypeFlags.FHidden)]
    public interface ISelfExerciseEvents_Event
    {
        event ISelfExerciseEvents_DataDownloadEventHandler DataDownload;
    }
    /// <summary>
    /// A dispinterface with two members.
    /// </summary>
    [ComImport, Guid("AE790072-D029-5FAD-BEC0-80F67EB0FF35"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch), TypeLibType(TypeLibTypeFlags.FDispatchable)]
    public interface ISequenceEvents
    {
        /// <summary>
        /// DispId 201. It takes a string, an int, a string and a double.
        /// </summary>
        [DispId(201)]
        void KeyStatus(string keyState, int number, string index, double timeTag);
        /// <summary>
        /// DispId 202. It has the same shape as IGradeEvents.KeyStatusSN.
        /// </summary>
        [DispId(202)]
        void KeyStatusSN(string keyState, string keyNum, string indexNum, double timeTag);
    }
    /// <summary>
    /// Copies KeyStatus.
    /// </summary>
    [ComVisible(false)]
    public delegate void ISequenceEvents_KeyStatusEventHandler(string keyState, int number, string index, double timeTag);
    /// <summary>
    /// Copies KeyStatusSN.
    /// </summary>
    [ComVisible(false)]
    public delegate void ISequenceEvents_KeyStatusSNEventHandler(string keyState, string keyNum, string indexNum, double timeTag);
    /// <summary>
    /// Names ISequenceEvents_EventProvider as the provider.
    /// </summary>
    [ComEventInterface(typeof(ISequenceEvents), typeof(ISequenceEvents_EventProvider)), TypeLibType(TypeLibTypeFlags.FHidden)]
    public interface ISequenceEvents_Event
    {
        event ISequenceEvents_KeyStatusEventHandler KeyStatus;
        event ISequenceEvents_KeyStatusSNEventHandler KeyStatusSN;
    }
    /// <summary>
    /// A dispinterface with eleven members, ids 201 to 211 with none skipped.
    /// </summary>
    [ComImport, Guid("9CBC4D22-5054-4394-806F-6ECE133C09FF"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch), TypeLibType(TypeLibTypeFlags.FDispatchable)]
    public interface ISignInEvents
    {
        /// <summary>
        /// DispId 201. It takes a string, two ints and a string.
        /// </summary>
        [DispId(201)]
        void KeyStatus(string baseTag, int mode, int status, string SN);
        /// <summary>
        /// DispId 202. It takes a string and two ints.
        /// </summary>
        [DispId(202)]
        void KeyAuthorize(string baseTag, int status, int selected);
        /// <summary>
        /// DispId 203. It takes a string and an int.
        /// </summary>
        [DispId(203)]
        void BackgroundSignInStatus(string baseTag, int status);
        /// <summary>
        /// DispId 204. It takes a string, an int, a string and a double.
        /// </summary>
        [DispId(204)]
        void KeyPressStatus(string baseTag, int status, string SN, double time);
        /// <summary>
        /// DispId 205. It has the same shape as KeyStatus, so only the id tells them apart.
        /// </summary>
        [DispId(205)]
        void KeyLoginStatus(string baseTag, int mode, int status, string SN);
        /// <summary>
        /// DispId 206. It takes a string, an int, a string and an int.
        /// </summary>
        [DispId(206)]
        void DynamicID(string baseTag, int status, string SN, int id);
        /// <summary>
        /// DispId 207. It takes a string, four ints and a string.
        /// </summary>
        [DispId(207)]
        void KeyLoginHardInfo(string baseTag, int mode, int status, int mask, int id, string SN);
        /// <summary>
        /// DispId 208. It takes a string, an int, a string and an int.
        /// </summary>
        [DispId(208)]
        void KeyAuthorizeSN(string baseTag, int status, string SN, int selected);
        /// <summary>
        /// DispId 209. It takes a string, an int, a string, an int and a string.
        /// </summary>
        [DispId(209)]
        void KeyLoginStatusSN(string baseTag, int mode, string SN, int status, string IP);
        /// <summary>
        /// DispId 210. It takes three strings and a double.
        /// </summary>
        [DispId(210)]
        void KeyStatusSN(string baseTag, string SN, string boxSN, double time);
        /// <summary>
        /// DispId 211. It has eight parameters, the most of any fired member here.
        /// </summary>
        [DispId(211)]
        void KeyLoginInfoSN(string baseTag, string SN, int mode, int status, int mask, int id, string IP, double time);
    }
    /// <summary>
    /// Copies KeyStatus.
    /// </summary>
    [ComVisible(false)]
    public delegate void ISignInEvents_KeyStatusEventHandler(string baseTag, int mode, int status, string SN);
    /// <summary>
    /// Copies KeyAuthorize.
    /// </summary>
    [ComVisible(false)]
    public delegate void ISignInEvents_KeyAuthorizeEventHandler(string baseTag, int status, int selected);
    /// <summary>
    /// Copies BackgroundSignInStatus.
    /// </summary>
    [ComVisible(false)]
    public delegate void ISignInEvents_BackgroundSignInStatusEventHandler(string baseTag, int status);
    /// <summary>
    /// Copies KeyPressStatus.
    /// </summary>
    [ComVisible(false)]
    public delegate void ISignInEvents_KeyPressStatusEventHandler(string baseTag, int status, string SN, double time);
    /// <summary>
    /// Copies KeyLoginStatus.
    /// </summary>
    [ComVisible(false)]
    public delegate void ISignInEvents_KeyLoginStatusEventHandler(string baseTag, int mode, int status, string SN);
    /// <summary>
    /// Copies DynamicID.
    /// </summary>
    [ComVisible(false)]
    public delegate void ISignInEvents_DynamicIDEventHandler(string baseTag, int status, string SN, int id);
    /// <summary>
    /// Copies KeyLoginHardInfo.
    /// </summary>
    [ComVisible(false)]
    public delegate void ISignInEvents_KeyLoginHardInfoEventHandler(string baseTag, int mode, int status, int mask, int id, string SN);
    /// <summary>
    /// Copies KeyAuthorizeSN.
    /// </summary>
    [ComVisible(false)]
    public delegate void ISignInEvents_KeyAuthorizeSNEventHandler(string baseTag, int status, string SN, int selected);
    /// <summary>
    /// Copies KeyLoginStatusSN.
    /// </summary>
    [ComVisible(false)]
    public delegate void ISignInEvents_KeyLoginStatusSNEventHandler(string baseTag, int mode, string SN, int status, string IP);
    /// <summary>
    /// Copies KeyStatusSN.
    /// </summary>
    [ComVisible(false)]
    public delegate void ISignInEvents_KeyStatusSNEventHandler(string baseTag, string SN, string boxSN, double time);
    /// <summary>
    /// Copies KeyLoginInfoSN, all eight parameters in order.
    /// </summary>
    [ComVisible(false)]
    public delegate void ISignInEvents_KeyLoginInfoSNEventHandler(string baseTag, string SN, int mode, int status, int mask, int id, string IP, double time);
    /// <summary>
    /// Names ISignInEvents_EventProvider as the provider.
    /// </summary>
    [ComEventInterface(typeof(ISignInEvents), typeof(ISignInEvents_EventProvider)), TypeLibType(TypeLibTypeFlags.FHidden)]
    public interface ISignInEvents_Event
    {
        event ISignInEvents_KeyStatusEventHandler KeyStatus;
        event ISignInEvents_KeyAuthorizeEventHandler KeyAuthorize;
        event ISignInEvents_BackgroundSignInStatusEventHandler BackgroundSignInStatus;
        event ISignInEvents_KeyPressStatusEventHandler KeyPressStatus;
        event ISignInEvents_KeyLoginStatusEventHandler KeyLoginStatus;
        event ISignInEvents_DynamicIDEventHandler DynamicID;
        event ISignInEvents_KeyLoginHardInfoEventHandler KeyLoginHardInfo;
        event ISignInEvents_KeyAuthorizeSNEventHandler KeyAuthorizeSN;
        event ISignInEvents_KeyLoginStatusSNEventHandler KeyLoginStatusSN;
        event ISignInEvents_KeyStatusSNEventHandler KeyStatusSN;
        event ISignInEvents_KeyLoginInfoSNEventHandler KeyLoginInfoSN;
    }
    /// <summary>
    /// A dispinterface with two members.
    /// </summary>
    [ComImport, Guid("55E75809-EE2E-443E-BC60-772999D66409"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch), TypeLibType(TypeLibTypeFlags.FDispatchable)]
    public interface ITrueFalseEvents
    {
        /// <summary>
        /// DispId 201. It takes a string, an int, a string and a double.
        /// </summary>
        [DispId(201)]
        void KeyStatus(string c, int v, string bstrUserRFID, double StatusTime);
        /// <summary>
        /// DispId 202. It takes three strings and a double.
        /// </summary>
        [DispId(202)]
        void KeyStatusSN(string c, string NetID, string bstrUserRFID, double StatusTime);
    }
    /// <summary>
    /// Copies KeyStatus.
    /// </summary>
    [ComVisible(false)]
    public delegate void ITrueFalseEvents_KeyStatusEventHandler(string c, int v, string bstrUserRFID, double StatusTime);
    /// <summary>
    /// Copies KeyStatusSN.
    /// </summary>
    [ComVisible(false)]
    public delegate void ITrueFalseEvents_KeyStatusSNEventHandler(string c, string NetID, string bstrUserRFID, double StatusTime);
    /// <summary>
    /// Names ITrueFalseEvents_EventProvider as the provider.
    /// </summary>
    [ComEventInterface(typeof(ITrueFalseEvents), typeof(ITrueFalseEvents_EventProvider)), TypeLibType(TypeLibTypeFlags.FHidden)]
    public interface ITrueFalseEvents_Event
    {
        event ITrueFalseEvents_KeyStatusEventHandler KeyStatus;
        event ITrueFalseEvents_KeyStatusSNEventHandler KeyStatusSN;
    }
    /// <summary>
    /// A dispinterface with two members.
    /// </summary>
    [ComImport, Guid("E0FD2902-7B73-4A0A-A0D8-B778CC921092"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch), TypeLibType(TypeLibTypeFlags.FDispatchable)]
    public interface IVoteEvents
    {
        /// <summary>
        /// DispId 201. It takes a string, an int and a string.
        /// </summary>
        [DispId(201)]
        void KeyStatus(string a, int b, string c);
        /// <summary>
        /// DispId 202. It takes three strings and a double.
        /// </summary>
        [DispId(202)]
        void KeyStatusSN(string a, string b, string c, double d);
    }
    /// <summary>
    /// Copies KeyStatus.
    /// </summary>
    [ComVisible(false)]
    public delegate void IVoteEvents_KeyStatusEventHandler(string a, int b, string c);
    /// <summary>
    /// Copies KeyStatusSN.
    /// </summary>
    [ComVisible(false)]
    public delegate void IVoteEvents_KeyStatusSNEventHandler(string a, string b, string c, double d);
    /// <summary>
    /// Names IVoteEvents_EventProvider as the provider.
    /// </summary>
    [ComEventInterface(typeof(IVoteEvents), typeof(IVoteEvents_EventProvider)), TypeLibType(TypeLibTypeFlags.FHidden)]
    public interface IVoteEvents_Event
    {
        event IVoteEvents_KeyStatusEventHandler KeyStatus;
        event IVoteEvents_KeyStatusSNEventHandler KeyStatusSN;
    }
    /// <summary>
    /// A dispinterface with one member.
    /// </summary>
    [ComImport, Guid("0264C334-F3AD-4C02-B909-4A10E276750F"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch), TypeLibType(TypeLibTypeFlags.FDispatchable)]
    public interface IWordStockEvents
    {
        /// <summary>
        /// DispId 201. It takes two ints and a string.
        /// </summary>
        [DispId(201)]
        void DataDownload(int a, int b, string c);
    }
    /// <summary>
    /// Copies DataDownload.
    /// </summary>
    [ComVisible(false)]
    public delegate void IWordStockEvents_DataDownloadEventHandler(int a, int b, string c);
    /// <summary>
    /// Names IWordStockEvents_EventProvider as the provider.
    /// </summary>
    [ComEventInterface(typeof(IWordStockEvents), typeof(IWordStockEvents_EventProvider)), TypeLibType(TypeLibTypeFlags.FHidden)]
    public interface IWordStockEvents_Event
    {
        event IWordStockEvents_DataDownloadEventHandler DataDownload;
    }
    internal sealed partial class IAvoidItemsDownloadEvents_EventProvider
    {
        /// <summary>
        /// Explicit implementation: the event is reachable only through
        /// IAvoidItemsDownloadEvents_Event, and both accessors pass the delegate straight to this
        /// provider's add_ and remove_ methods.
        /// </summary>
        event IAvoidItemsDownloadEvents_DataDownloadEventHandler IAvoidItemsDownloadEvents_Event.DataDownload { add { add_DataDownload(value); } remove { remove_DataDownload(value); } }
        /// <summary>
        /// Unadvises every sink helper and releases the connection point (called by Dispose).
        /// </summary>
        private void Finalize()
        {
            // Locking on the provider lets only one thread tear down at a time. A second caller
            // waits, then finds the connection point null.
            lock (this)
            {
                // A null connection point means nothing is connected or teardown already ran, so
                // the method returns without touching the list of sink helpers.
                if (m_ConnectionPoint == null) return;
                // Each sink helper is unadvised with the cookie it holds, and this has to happen
                // before the release below while the connection point is still usable. The foreach
                // casts each element to the sink helper type. If Unadvise throws, the loop stops
                // and the fields stay set.
                if (m_aEventSinkHelpers != null)
                    foreach (IAvoidItemsDownloadEvents_SinkHelper helper in m_aEventSinkHelpers)
                        m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                // This drops the runtime callable wrapper's reference to the connection point. Any
                // other managed reference to the same wrapper would find it detached afterwards.
                Marshal.ReleaseComObject(m_ConnectionPoint);
                // Clearing the field is what makes a later call take the early return above.
                m_ConnectionPoint = null;
                // Dropping the list lets the sink helpers be collected once nothing else holds
                // them.
                m_aEventSinkHelpers = null;
            }
        }
    }
    internal sealed partial class IBaseConnectionEvents_EventProvider
    {
        /// <summary>
        /// Unadvises every sink helper and releases the connection point (called by Dispose).
        /// </summary>
        private void Finalize()
        {
            // The lock serializes teardown, so two concurrent calls cannot unadvise the same
            // cookies twice.
            lock (this)
            {
                // Returns at once if no connection point is held.
                if (m_ConnectionPoint == null) return;
                // Unadvises with each helper's cookie. An empty list skips the loop and goes
                // straight to the release.
                if (m_aEventSinkHelpers != null)
                    foreach (IBaseConnectionEvents_SinkHelper helper in m_aEventSinkHelpers)
                        m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                // Released only after every unadvise has succeeded.
                Marshal.ReleaseComObject(m_ConnectionPoint);
                // Set to null so that repeated calls do nothing.
                m_ConnectionPoint = null;
                // The list is cleared with the connection point, keeping the two fields
                // consistent.
                m_aEventSinkHelpers = null;
            }
        }
    }
    internal sealed partial class IBatchEvaluationEvents_EventProvider
    {
        /// <summary>
        /// Forwards to add_KeyStatus and remove_KeyStatus. Because the implementation is explicit,
        /// it is invisible on the provider type itself.
        /// </summary>
        event IBatchEvaluationEvents_KeyStatusEventHandler IBatchEvaluationEvents_Event.KeyStatus { add { add_KeyStatus(value); } remove { remove_KeyStatus(value); } }
        /// <summary>
        /// Forwards DataDownload handlers to this provider's add_ and remove_ pair.
        /// </summary>
        event IBatchEvaluationEvents_DataDownloadEventHandler IBatchEvaluationEvents_Event.DataDownload { add { add_DataDownload(value); } remove { remove_DataDownload(value); } }
        /// <summary>
        /// Unadvises every sink helper and releases the connection point (called by Dispose).
        /// </summary>
        private void Finalize()
        {
            // The lock on this covers the unadvise, the release and the clearing as one step.
            lock (this)
            {
                // The early return keeps a second teardown from touching a released connection
                // point.
                if (m_ConnectionPoint == null) return;
                // Each cookie returned when its helper was advised is handed back here. The list
                // is skipped when it is null.
                if (m_aEventSinkHelpers != null)
                    foreach (IBatchEvaluationEvents_SinkHelper helper in m_aEventSinkHelpers)
                        m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                // The order matters: unadvise first, release second.
                Marshal.ReleaseComObject(m_ConnectionPoint);
                // A null field marks the provider as torn down.
                m_ConnectionPoint = null;
                // It is cleared last, after the release.
                m_aEventSinkHelpers = null;
            }
        }
    }
    internal sealed partial class IBatchScoreEvents_EventProvider
    {
        /// <summary>
        /// KeyStatus add and remove go to this provider's own methods.
        /// </summary>
        event IBatchScoreEvents_KeyStatusEventHandler IBatchScoreEvents_Event.KeyStatus { add { add_KeyStatus(value); } remove { remove_KeyStatus(value); } }
        /// <summary>
        /// DataDownload add and remove go to this provider's own methods.
        /// </summary>
        event IBatchScoreEvents_DataDownloadEventHandler IBatchScoreEvents_Event.DataDownload { add { add_DataDownload(value); } remove { remove_DataDownload(value); } }
        /// <summary>
        /// Unadvises every sink helper and releases the connection point (called by Dispose).
        /// </summary>
        private void Finalize()
        {
            // Serializes teardown on the provider instance.
            lock (this)
            {
                // This is the no-op path when nothing is connected.
                if (m_ConnectionPoint == null) return;
                // Unadvises each helper by cookie. An exception from Unadvise leaves the remaining
                // helpers advised and the fields unchanged.
                if (m_aEventSinkHelpers != null)
                    foreach (IBatchScoreEvents_SinkHelper helper in m_aEventSinkHelpers)
                        m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                // Releases the connection point's wrapper once all sinks are detached.
                Marshal.ReleaseComObject(m_ConnectionPoint);
                // Null marks the provider as torn down.
                m_ConnectionPoint = null;
                // The helper list goes with the connection point.
                m_aEventSinkHelpers = null;
            }
        }
    }
    internal sealed partial class IBatchVoteEvents_EventProvider
    {
        /// <summary>
        /// Passes KeyStatus handlers to add_KeyStatus and remove_KeyStatus. This provider part
        /// declares no Finalize.
        /// </summary>
        event IBatchVoteEvents_KeyStatusEventHandler IBatchVoteEvents_Event.KeyStatus { add { add_KeyStatus(value); } remove { remove_KeyStatus(value); } }
        /// <summary>
        /// Passes DataDownload handlers to add_DataDownload and remove_DataDownload.
        /// </summary>
        event IBatchVoteEvents_DataDownloadEventHandler IBatchVoteEvents_Event.DataDownload { add { add_DataDownload(value); } remove { remove_DataDownload(value); } }
    }
    internal sealed partial class IBusinessResearchEvents_EventProvider
    {
        /// <summary>
        /// Unadvises every sink helper and releases the connection point (called by Dispose).
        /// </summary>
        private void Finalize()
        {
            // Teardown runs under the provider's own lock.
            lock (this)
            {
                // Returns early when the connection point is already null.
                if (m_ConnectionPoint == null) return;
                // Each sink helper's cookie is unadvised in list order.
                if (m_aEventSinkHelpers != null)
                    foreach (IBusinessResearchEvents_SinkHelper helper in m_aEventSinkHelpers)
                        m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                // Released only after the loop finishes without an exception.
                Marshal.ReleaseComObject(m_ConnectionPoint);
                // Cleared so that a repeated call is harmless.
                m_ConnectionPoint = null;
                // The list is dropped with the connection point.
                m_aEventSinkHelpers = null;
            }
        }
    }
    internal sealed partial class IChoicesEvents_EventProvider
    {
        /// <summary>
        /// Explicit KeyStatus: both accessors delegate to this provider's methods.
        /// </summary>
        event IChoicesEvents_KeyStatusEventHandler IChoicesEvents_Event.KeyStatus { add { add_KeyStatus(value); } remove { remove_KeyStatus(value); } }
        /// <summary>
        /// Explicit KeyStatusSN: both accessors delegate to this provider's methods.
        /// </summary>
        event IChoicesEvents_KeyStatusSNEventHandler IChoicesEvents_Event.KeyStatusSN { add { add_KeyStatusSN(value); } remove { remove_KeyStatusSN(value); } }
        /// <summary>
        /// Unadvises every sink helper and releases the connection point (called by Dispose).
        /// </summary>
        private void Finalize()
        {
            // Locks the provider for the whole teardown.
            lock (this)
            {
                // The guard makes a second call a no-op.
                if (m_ConnectionPoint == null) return;
                // Detaches every advised helper by its cookie before the release.
                if (m_aEventSinkHelpers != null)
                    foreach (IChoicesEvents_SinkHelper helper in m_aEventSinkHelpers)
                        m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                // Releases the connection point's wrapper.
                Marshal.ReleaseComObject(m_ConnectionPoint);
                // A null field shows later calls that teardown is done.
                m_ConnectionPoint = null;
                // The helpers are dropped.
                m_aEventSinkHelpers = null;
            }
        }
    }
    internal sealed partial class IClozeEvents_EventProvider
    {
        /// <summary>
        /// The single event of this source is forwarded to add_KeyStatus and remove_KeyStatus.
        /// </summary>
        event IClozeEvents_KeyStatusEventHandler IClozeEvents_Event.KeyStatus { add { add_KeyStatus(value); } remove { remove_KeyStatus(value); } }
        /// <summary>
        /// Unadvises every sink helper and releases the connection point (called by Dispose).
        /// </summary>
        private void Finalize()
        {
            // Serialized on the provider instance.
            lock (this)
            {
                // Nothing to tear down when no connection point is held.
                if (m_ConnectionPoint == null) return;
                // The cookies are unadvised one by one. A null list skips this step.
                if (m_aEventSinkHelpers != null)
                    foreach (IClozeEvents_SinkHelper helper in m_aEventSinkHelpers)
                        m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                // Released after every unadvise.
                Marshal.ReleaseComObject(m_ConnectionPoint);
                // Cleared to make the method idempotent.
                m_ConnectionPoint = null;
                // The list is cleared along with the connection point.
                m_aEventSinkHelpers = null;
            }
        }
    }
    internal sealed partial class IDataCaptureEvents_EventProvider
    {
        /// <summary>
        /// Unadvises every sink helper and releases the connection point (called by Dispose).
        /// </summary>
        private void Finalize()
        {
            // Same locked teardown as the other providers, for the DataCapture events.
            lock (this)
            {
                // Returns when the connection point is null.
                if (m_ConnectionPoint == null) return;
                // Unadvises each IDataCaptureEvents_SinkHelper cookie.
                if (m_aEventSinkHelpers != null)
                    foreach (IDataCaptureEvents_SinkHelper helper in m_aEventSinkHelpers)
                        m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                // Releases the connection point.
                Marshal.ReleaseComObject(m_ConnectionPoint);
                // Clears the connection point field.
                m_ConnectionPoint = null;
                // Clears the helper list.
                m_aEventSinkHelpers = null;
            }
        }
    }
    internal sealed partial class IDeskBrandEvents_EventProvider
    {
        /// <summary>
        /// Each of the four DeskBrand events forwards its delegate unchanged to the matching add_
        /// or remove_ method.
        /// </summary>
        event IDeskBrandEvents_LampSwitchStatusEventHandler IDeskBrandEvents_Event.LampSwitchStatus { add { add_LampSwitchStatus(value); } remove { remove_LampSwitchStatus(value); } }
        /// <summary>
        /// Forwards LampConfig to its add_ and remove_ pair.
        /// </summary>
        event IDeskBrandEvents_LampConfigEventHandler IDeskBrandEvents_Event.LampConfig { add { add_LampConfig(value); } remove { remove_LampConfig(value); } }
        /// <summary>
        /// Forwards TimeStatus to its add_ and remove_ pair.
        /// </summary>
        event IDeskBrandEvents_TimeStatusEventHandler IDeskBrandEvents_Event.TimeStatus { add { add_TimeStatus(value); } remove { remove_TimeStatus(value); } }
        /// <summary>
        /// Forwards ScoreStatus to its add_ and remove_ pair.
        /// </summary>
        event IDeskBrandEvents_ScoreStatusEventHandler IDeskBrandEvents_Event.ScoreStatus { add { add_ScoreStatus(value); } remove { remove_ScoreStatus(value); } }
        /// <summary>
        /// Unadvises every sink helper and releases the connection point (called by Dispose).
        /// </summary>
        private void Finalize()
        {
            // One lock spans unadvise, release and reset.
            lock (this)
            {
                // The guard against a repeated or premature call.
                if (m_ConnectionPoint == null) return;
                // Detaches every DeskBrand sink helper by its cookie.
                if (m_aEventSinkHelpers != null)
                    foreach (IDeskBrandEvents_SinkHelper helper in m_aEventSinkHelpers)
                        m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                // Releases only after the loop.
                Marshal.ReleaseComObject(m_ConnectionPoint);
                // Resets the connection point field.
                m_ConnectionPoint = null;
                // Resets the helper list.
                m_aEventSinkHelpers = null;
            }
        }
    }
    internal sealed partial class IElectionEvents_EventProvider
    {
        /// <summary>
        /// Forwards KeyStatus to this provider's add_ and remove_ methods.
        /// </summary>
        event IElectionEvents_KeyStatusEventHandler IElectionEvents_Event.KeyStatus { add { add_KeyStatus(value); } remove { remove_KeyStatus(value); } }
        /// <summary>
        /// Forwards DataDownload to this provider's add_ and remove_ methods.
        /// </summary>
        event IElectionEvents_DataDownloadEventHandler IElectionEvents_Event.DataDownload { add { add_DataDownload(value); } remove { remove_DataDownload(value); } }
        /// <summary>
        /// Forwards Elector to this provider's add_ and remove_ methods.
        /// </summary>
        event IElectionEvents_ElectorEventHandler IElectionEvents_Event.Elector { add { add_Elector(value); } remove { remove_Elector(value); } }
        /// <summary>
        /// Forwards Referrer to this provider's add_ and remove_ methods.
        /// </summary>
        event IElectionEvents_ReferrerEventHandler IElectionEvents_Event.Referrer { add { add_Referrer(value); } remove { remove_Referrer(value); } }
        /// <summary>
        /// Unadvises every sink helper and releases the connection point (called by Dispose).
        /// </summary>
        private void Finalize()
        {
            // Serializes the Election provider's teardown.
            lock (this)
            {
                // Returns if already torn down or never connected.
                if (m_ConnectionPoint == null) return;
                // Each helper's cookie is handed back to the connection point.
                if (m_aEventSinkHelpers != null)
                    foreach (IElectionEvents_SinkHelper helper in m_aEventSinkHelpers)
                        m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                // Releases the wrapper once no sink remains advised.
                Marshal.ReleaseComObject(m_ConnectionPoint);
                // Null here stops later teardown.
                m_ConnectionPoint = null;
                // Drops the helper list.
                m_aEventSinkHelpers = null;
            }
        }
    }
    internal sealed partial class IEvaluationEvents_EventProvider
    {
        /// <summary>
        /// KeyStatus is forwarded to add_KeyStatus and remove_KeyStatus.
        /// </summary>
        event IEvaluationEvents_KeyStatusEventHandler IEvaluationEvents_Event.KeyStatus { add { add_KeyStatus(value); } remove { remove_KeyStatus(value); } }
        /// <summary>
        /// DataDownload is forwarded to add_DataDownload and remove_DataDownload.
        /// </summary>
        event IEvaluationEvents_DataDownloadEventHandler IEvaluationEvents_Event.DataDownload { add { add_DataDownload(value); } remove { remove_DataDownload(value); } }
        /// <summary>
        /// KeyStatusSN is forwarded to add_KeyStatusSN and remove_KeyStatusSN.
        /// </summary>
        event IEvaluationEvents_KeyStatusSNEventHandler IEvaluationEvents_Event.KeyStatusSN { add { add_KeyStatusSN(value); } remove { remove_KeyStatusSN(value); } }
        /// <summary>
        /// Unadvises every sink helper and releases the connection point (called by Dispose).
        /// </summary>
        private void Finalize()
        {
            // Teardown under the provider's lock.
            lock (this)
            {
                // This early exit makes repeated calls safe to make.
                if (m_ConnectionPoint == null) return;
                // Unadvises every Evaluation sink helper.
                if (m_aEventSinkHelpers != null)
                    foreach (IEvaluationEvents_SinkHelper helper in m_aEventSinkHelpers)
                        m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                // Released after the sinks are detached.
                Marshal.ReleaseComObject(m_ConnectionPoint);
                // Clears the connection point.
                m_ConnectionPoint = null;
                // Clears the list.
                m_aEventSinkHelpers = null;
            }
        }
    }
    internal sealed partial class IEvaluationRuleExplainEvents_EventProvider
    {
        /// <summary>
        /// The single DataDownload event forwards to this provider's accessors.
        /// </summary>
        event IEvaluationRuleExplainEvents_DataDownloadEventHandler IEvaluationRuleExplainEvents_Event.DataDownload { add { add_DataDownload(value); } remove { remove_DataDownload(value); } }
        /// <summary>
        /// Unadvises every sink helper and releases the connection point (called by Dispose).
        /// </summary>
        private void Finalize()
        {
            // Locks for teardown.
            lock (this)
            {
                // Returns if no connection point is held.
                if (m_ConnectionPoint == null) return;
                // Unadvises by cookie in list order.
                if (m_aEventSinkHelpers != null)
                    foreach (IEvaluationRuleExplainEvents_SinkHelper helper in m_aEventSinkHelpers)
                        m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                // Releases the connection point.
                Marshal.ReleaseComObject(m_ConnectionPoint);
                // Marks the provider as torn down.
                m_ConnectionPoint = null;
                // Releases the helper list.
                m_aEventSinkHelpers = null;
            }
        }
    }
    internal sealed partial class IExaminationEvents_EventProvider
    {
        /// <summary>
        /// Forwards ExamProgress handlers.
        /// </summary>
        event IExaminationEvents_ExamProgressEventHandler IExaminationEvents_Event.ExamProgress { add { add_ExamProgress(value); } remove { remove_ExamProgress(value); } }
        /// <summary>
        /// Forwards ExamResult handlers.
        /// </summary>
        event IExaminationEvents_ExamResultEventHandler IExaminationEvents_Event.ExamResult { add { add_ExamResult(value); } remove { remove_ExamResult(value); } }
        /// <summary>
        /// Forwards SubmittedAdvance handlers.
        /// </summary>
        event IExaminationEvents_SubmittedAdvanceEventHandler IExaminationEvents_Event.SubmittedAdvance { add { add_SubmittedAdvance(value); } remove { remove_SubmittedAdvance(value); } }
        /// <summary>
        /// Forwards SubmittedDataSN handlers.
        /// </summary>
        event IExaminationEvents_SubmittedDataSNEventHandler IExaminationEvents_Event.SubmittedDataSN { add { add_SubmittedDataSN(value); } remove { remove_SubmittedDataSN(value); } }
        /// <summary>
        /// Unadvises every sink helper and releases the connection point (called by Dispose).
        /// </summary>
        private void Finalize()
        {
            // Serialized teardown for the Examination provider.
            lock (this)
            {
                // The early exit when already torn down.
                if (m_ConnectionPoint == null) return;
                // Each Examination sink helper is unadvised with its cookie.
                if (m_aEventSinkHelpers != null)
                    foreach (IExaminationEvents_SinkHelper helper in m_aEventSinkHelpers)
                        m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                // Releases once the loop has finished.
                Marshal.ReleaseComObject(m_ConnectionPoint);
                // Nulls the connection point.
                m_ConnectionPoint = null;
                // Nulls the helper list.
                m_aEventSinkHelpers = null;
            }
        }
    }
    internal sealed partial class IFileDownloadEvents_EventProvider
    {
        /// <summary>
        /// Forwards the single DataDownload event.
        /// </summary>
        event IFileDownloadEvents_DataDownloadEventHandler IFileDownloadEvents_Event.DataDownload { add { add_DataDownload(value); } remove { remove_DataDownload(value); } }
        /// <summary>
        /// Unadvises every sink helper and releases the connection point (called by Dispose).
        /// </summary>
        private void Finalize()
        {
            // Locks the provider.
            lock (this)
            {
                // Returns if nothing is connected.
                if (m_ConnectionPoint == null) return;
                // Unadvises each helper's cookie.
                if (m_aEventSinkHelpers != null)
                    foreach (IFileDownloadEvents_SinkHelper helper in m_aEventSinkHelpers)
                        m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                // Releases the connection point.
                Marshal.ReleaseComObject(m_ConnectionPoint);
                // Clears the connection point field.
                m_ConnectionPoint = null;
                // Clears the helper field.
                m_aEventSinkHelpers = null;
            }
        }
    }
    internal sealed partial class IGradeEvents_EventProvider
    {
        /// <summary>
        /// Forwards KeyStatus.
        /// </summary>
        event IGradeEvents_KeyStatusEventHandler IGradeEvents_Event.KeyStatus { add { add_KeyStatus(value); } remove { remove_KeyStatus(value); } }
        /// <summary>
        /// Forwards KeyStatusSN.
        /// </summary>
        event IGradeEvents_KeyStatusSNEventHandler IGradeEvents_Event.KeyStatusSN { add { add_KeyStatusSN(value); } remove { remove_KeyStatusSN(value); } }
        /// <summary>
        /// Unadvises every sink helper and releases the connection point (called by Dispose).
        /// </summary>
        private void Finalize()
        {
            // Teardown under the lock.
            lock (this)
            {
                // Guard for repeated calls.
                if (m_ConnectionPoint == null) return;
                // Unadvises the Grade sink helpers.
                if (m_aEventSinkHelpers != null)
                    foreach (IGradeEvents_SinkHelper helper in m_aEventSinkHelpers)
                        m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                // Releases after the unadvise loop.
                Marshal.ReleaseComObject(m_ConnectionPoint);
                // Clears the connection point.
                m_ConnectionPoint = null;
                // Clears the list.
                m_aEventSinkHelpers = null;
            }
        }
    }
    internal sealed partial class IHardwareMonitorEvents_EventProvider
    {
        /// <summary>
        /// Forwards KeyStatus to the provider. This part, like BatchVote's, declares no Finalize.
        /// </summary>
        event IHardwareMonitorEvents_KeyStatusEventHandler IHardwareMonitorEvents_Event.KeyStatus { add { add_KeyStatus(value); } remove { remove_KeyStatus(value); } }
        /// <summary>
        /// Forwards KeyStatusSN to the provider.
        /// </summary>
        event IHardwareMonitorEvents_KeyStatusSNEventHandler IHardwareMonitorEvents_Event.KeyStatusSN { add { add_KeyStatusSN(value); } remove { remove_KeyStatusSN(value); } }
    }
    internal sealed partial class IHardwareTestEvents_EventProvider
    {
        /// <summary>
        /// Forwards KeyTestStatus.
        /// </summary>
        event IHardwareTestEvents_KeyTestStatusEventHandler IHardwareTestEvents_Event.KeyTestStatus { add { add_KeyTestStatus(value); } remove { remove_KeyTestStatus(value); } }
        /// <summary>
        /// Forwards KeyMonitorStatus.
        /// </summary>
        event IHardwareTestEvents_KeyMonitorStatusEventHandler IHardwareTestEvents_Event.KeyMonitorStatus { add { add_KeyMonitorStatus(value); } remove { remove_KeyMonitorStatus(value); } }
        /// <summary>
        /// Forwards KeyTestStatusSN.
        /// </summary>
        event IHardwareTestEvents_KeyTestStatusSNEventHandler IHardwareTestEvents_Event.KeyTestStatusSN { add { add_KeyTestStatusSN(value); } remove { remove_KeyTestStatusSN(value); } }
        /// <summary>
        /// Forwards KeyMonitorStatusSN.
        /// </summary>
        event IHardwareTestEvents_KeyMonitorStatusSNEventHandler IHardwareTestEvents_Event.KeyMonitorStatusSN { add { add_KeyMonitorStatusSN(value); } remove { remove_KeyMonitorStatusSN(value); } }
    }
    internal sealed partial class IHomeworkEvents_EventProvider
    {
        /// <summary>
        /// Forwards HomeworkResult.
        /// </summary>
        event IHomeworkEvents_HomeworkResultEventHandler IHomeworkEvents_Event.HomeworkResult { add { add_HomeworkResult(value); } remove { remove_HomeworkResult(value); } }
        /// <summary>
        /// Forwards DataDownload.
        /// </summary>
        event IHomeworkEvents_DataDownloadEventHandler IHomeworkEvents_Event.DataDownload { add { add_DataDownload(value); } remove { remove_DataDownload(value); } }
        /// <summary>
        /// Unadvises every sink helper and releases the connection point (called by Dispose).
        /// </summary>
        private void Finalize()
        {
            // Locks the Homework provider for teardown.
            lock (this)
            {
                // Returns when already torn down.
                if (m_ConnectionPoint == null) return;
                // Each helper's cookie is unadvised.
                if (m_aEventSinkHelpers != null)
                    foreach (IHomeworkEvents_SinkHelper helper in m_aEventSinkHelpers)
                        m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                // Releases the connection point.
                Marshal.ReleaseComObject(m_ConnectionPoint);
                // Nulls the field.
                m_ConnectionPoint = null;
                // Nulls the list.
                m_aEventSinkHelpers = null;
            }
        }
    }
    internal sealed partial class IMessageEvents_EventProvider
    {
        /// <summary>
        /// Forwards KeyStatus.
        /// </summary>
        event IMessageEvents_KeyStatusEventHandler IMessageEvents_Event.KeyStatus { add { add_KeyStatus(value); } remove { remove_KeyStatus(value); } }
        /// <summary>
        /// Forwards ReceiveMessage.
        /// </summary>
        event IMessageEvents_ReceiveMessageEventHandler IMessageEvents_Event.ReceiveMessage { add { add_ReceiveMessage(value); } remove { remove_ReceiveMessage(value); } }
        /// <summary>
        /// Unadvises every sink helper and releases the connection point (called by Dispose).
        /// </summary>
        private void Finalize()
        {
            // Serialized teardown.
            lock (this)
            {
                // The guard against running twice.
                if (m_ConnectionPoint == null) return;
                // Unadvises the Message sink helpers.
                if (m_aEventSinkHelpers != null)
                    foreach (IMessageEvents_SinkHelper helper in m_aEventSinkHelpers)
                        m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                // Releases after every unadvise.
                Marshal.ReleaseComObject(m_ConnectionPoint);
                // Clears the connection point.
                m_ConnectionPoint = null;
                // Clears the list.
                m_aEventSinkHelpers = null;
            }
        }
    }
    internal sealed partial class IMobileBaseManageEvents_EventProvider
    {
        /// <summary>
        /// Forwards the single Enabled event.
        /// </summary>
        event IMobileBaseManageEvents_EnabledEventHandler IMobileBaseManageEvents_Event.Enabled { add { add_Enabled(value); } remove { remove_Enabled(value); } }
        /// <summary>
        /// Unadvises every sink helper and releases the connection point (called by Dispose).
        /// </summary>
        private void Finalize()
        {
            // Locks the provider.
            lock (this)
            {
                // Returns if no connection point is held.
                if (m_ConnectionPoint == null) return;
                // Unadvises each MobileBaseManage sink helper.
                if (m_aEventSinkHelpers != null)
                    foreach (IMobileBaseManageEvents_SinkHelper helper in m_aEventSinkHelpers)
                        m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                // Releases the connection point.
                Marshal.ReleaseComObject(m_ConnectionPoint);
                // Clears it.
                m_ConnectionPoint = null;
                // Clears the list.
                m_aEventSinkHelpers = null;
            }
        }
    }
    internal sealed partial class IMultipleAssessEvents_EventProvider
    {
        /// <summary>
        /// Forwards KeyStatus.
        /// </summary>
        event IMultipleAssessEvents_KeyStatusEventHandler IMultipleAssessEvents_Event.KeyStatus { add { add_KeyStatus(value); } remove { remove_KeyStatus(value); } }
        /// <summary>
        /// Forwards DataDownload.
        /// </summary>
        event IMultipleAssessEvents_DataDownloadEventHandler IMultipleAssessEvents_Event.DataDownload { add { add_DataDownload(value); } remove { remove_DataDownload(value); } }
        /// <summary>
        /// Unadvises every sink helper and releases the connection point (called by Dispose).
        /// </summary>
        private void Finalize()
        {
            // Teardown under the lock.
            lock (this)
            {
                // The early exit.
                if (m_ConnectionPoint == null) return;
                // Unadvises by cookie.
                if (m_aEventSinkHelpers != null)
                    foreach (IMultipleAssessEvents_SinkHelper helper in m_aEventSinkHelpers)
                        m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                // Releases once no sink is advised.
                Marshal.ReleaseComObject(m_ConnectionPoint);
                // Clears the connection point.
                m_ConnectionPoint = null;
                // Clears the list.
                m_aEventSinkHelpers = null;
            }
        }
    }
    internal sealed partial class INumberEvents_EventProvider
    {
        /// <summary>
        /// Forwards KeyStatus.
        /// </summary>
        event INumberEvents_KeyStatusEventHandler INumberEvents_Event.KeyStatus { add { add_KeyStatus(value); } remove { remove_KeyStatus(value); } }
        /// <summary>
        /// Forwards KeyStatusSN.
        /// </summary>
        event INumberEvents_KeyStatusSNEventHandler INumberEvents_Event.KeyStatusSN { add { add_KeyStatusSN(value); } remove { remove_KeyStatusSN(value); } }
        /// <summary>
        /// Unadvises every sink helper and releases the connection point (called by Dispose).
        /// </summary>
        private void Finalize()
        {
            // Locks the Number provider.
            lock (this)
            {
                // Returns if already torn down.
                if (m_ConnectionPoint == null) return;
                // Unadvises each helper.
                if (m_aEventSinkHelpers != null)
                    foreach (INumberEvents_SinkHelper helper in m_aEventSinkHelpers)
                        m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                // Releases the connection point.
                Marshal.ReleaseComObject(m_ConnectionPoint);
                // Nulls the connection point.
                m_ConnectionPoint = null;
                // Nulls the list.
                m_aEventSinkHelpers = null;
            }
        }
    }
    internal sealed partial class IRequestEvents_EventProvider
    {
        /// <summary>
        /// Forwards KeyStatus.
        /// </summary>
        event IRequestEvents_KeyStatusEventHandler IRequestEvents_Event.KeyStatus { add { add_KeyStatus(value); } remove { remove_KeyStatus(value); } }
        /// <summary>
        /// Forwards ChairControl.
        /// </summary>
        event IRequestEvents_ChairControlEventHandler IRequestEvents_Event.ChairControl { add { add_ChairControl(value); } remove { remove_ChairControl(value); } }
        /// <summary>
        /// Unadvises every sink helper and releases the connection point (called by Dispose).
        /// </summary>
        private void Finalize()
        {
            // Serialized teardown for the Request provider.
            lock (this)
            {
                // Returns when nothing is connected.
                if (m_ConnectionPoint == null) return;
                // Unadvises each cookie.
                if (m_aEventSinkHelpers != null)
                    foreach (IRequestEvents_SinkHelper helper in m_aEventSinkHelpers)
                        m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                // Releases after the loop.
                Marshal.ReleaseComObject(m_ConnectionPoint);
                // Clears the connection point.
                m_ConnectionPoint = null;
                // Clears the list.
                m_aEventSinkHelpers = null;
            }
        }
    }
    internal sealed partial class IRushAnswerEvents_EventProvider
    {
        /// <summary>
        /// Forwards KeyStatus.
        /// </summary>
        event IRushAnswerEvents_KeyStatusEventHandler IRushAnswerEvents_Event.KeyStatus { add { add_KeyStatus(value); } remove { remove_KeyStatus(value); } }
        /// <summary>
        /// Forwards KeyStatusSN.
        /// </summary>
        event IRushAnswerEvents_KeyStatusSNEventHandler IRushAnswerEvents_Event.KeyStatusSN { add { add_KeyStatusSN(value); } remove { remove_KeyStatusSN(value); } }
        /// <summary>
        /// Unadvises every sink helper and releases the connection point (called by Dispose).
        /// </summary>
        private void Finalize()
        {
            // Locks for teardown.
            lock (this)
            {
                // The guard.
                if (m_ConnectionPoint == null) return;
                // Unadvises the RushAnswer sink helpers.
                if (m_aEventSinkHelpers != null)
                    foreach (IRushAnswerEvents_SinkHelper helper in m_aEventSinkHelpers)
                        m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                // Releases the connection point.
                Marshal.ReleaseComObject(m_ConnectionPoint);
                // Clears it.
                m_ConnectionPoint = null;
                // Clears the list.
                m_aEventSinkHelpers = null;
            }
        }
    }
    internal sealed partial class ISelfExerciseEvents_EventProvider
    {
        /// <summary>
        /// Forwards the single DataDownload event.
        /// </summary>
        event ISelfExerciseEvents_DataDownloadEventHandler ISelfExerciseEvents_Event.DataDownload { add { add_DataDownload(value); } remove { remove_DataDownload(value); } }
        /// <summary>
        /// Unadvises every sink helper and releases the connection point (called by Dispose).
        /// </summary>
        private void Finalize()
        {
            // Teardown under the lock.
            lock (this)
            {
                // Returns if no connection point is held.
                if (m_ConnectionPoint == null) return;
                // Unadvises each SelfExercise helper.
                if (m_aEventSinkHelpers != null)
                    foreach (ISelfExerciseEvents_SinkHelper helper in m_aEventSinkHelpers)
                        m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                // Releases the connection point.
                Marshal.ReleaseComObject(m_ConnectionPoint);
                // Clears the connection point.
                m_ConnectionPoint = null;
                // Clears the list.
                m_aEventSinkHelpers = null;
            }
        }
    }
    internal sealed partial class ISequenceEvents_EventProvider
    {
        /// <summary>
        /// Forwards KeyStatus.
        /// </summary>
        event ISequenceEvents_KeyStatusEventHandler ISequenceEvents_Event.KeyStatus { add { add_KeyStatus(value); } remove { remove_KeyStatus(value); } }
        /// <summary>
        /// Forwards KeyStatusSN.
        /// </summary>
        event ISequenceEvents_KeyStatusSNEventHandler ISequenceEvents_Event.KeyStatusSN { add { add_KeyStatusSN(value); } remove { remove_KeyStatusSN(value); } }
        /// <summary>
        /// Unadvises every sink helper and releases the connection point (called by Dispose).
        /// </summary>
        private void Finalize()
        {
            // Locks the Sequence provider.
            lock (this)
            {
                // The early exit.
                if (m_ConnectionPoint == null) return;
                // Unadvises by cookie.
                if (m_aEventSinkHelpers != null)
                    foreach (ISequenceEvents_SinkHelper helper in m_aEventSinkHelpers)
                        m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                // Releases after the loop.
                Marshal.ReleaseComObject(m_ConnectionPoint);
                // Clears the connection point.
                m_ConnectionPoint = null;
                // Clears the list.
                m_aEventSinkHelpers = null;
            }
        }
    }
    internal sealed partial class ISignInEvents_EventProvider
    {
        /// <summary>
        /// Each of the eleven SignIn events below forwards its delegate unchanged to the provider's
        /// matching add_ and remove_ methods.
        /// </summary>
        event ISignInEvents_KeyStatusEventHandler ISignInEvents_Event.KeyStatus { add { add_KeyStatus(value); } remove { remove_KeyStatus(value); } }
        /// <summary>
        /// Forwards KeyAuthorize.
        /// </summary>
        event ISignInEvents_KeyAuthorizeEventHandler ISignInEvents_Event.KeyAuthorize { add { add_KeyAuthorize(value); } remove { remove_KeyAuthorize(value); } }
        /// <summary>
        /// Forwards BackgroundSignInStatus.
        /// </summary>
        event ISignInEvents_BackgroundSignInStatusEventHandler ISignInEvents_Event.BackgroundSignInStatus { add { add_BackgroundSignInStatus(value); } remove { remove_BackgroundSignInStatus(value); } }
        /// <summary>
        /// Forwards KeyPressStatus.
        /// </summary>
        event ISignInEvents_KeyPressStatusEventHandler ISignInEvents_Event.KeyPressStatus { add { add_KeyPressStatus(value); } remove { remove_KeyPressStatus(value); } }
        /// <summary>
        /// Forwards KeyLoginStatus.
        /// </summary>
        event ISignInEvents_KeyLoginStatusEventHandler ISignInEvents_Event.KeyLoginStatus { add { add_KeyLoginStatus(value); } remove { remove_KeyLoginStatus(value); } }
        /// <summary>
        /// Forwards DynamicID.
        /// </summary>
        event ISignInEvents_DynamicIDEventHandler ISignInEvents_Event.DynamicID { add { add_DynamicID(value); } remove { remove_DynamicID(value); } }
        /// <summary>
        /// Forwards KeyLoginHardInfo.
        /// </summary>
        event ISignInEvents_KeyLoginHardInfoEventHandler ISignInEvents_Event.KeyLoginHardInfo { add { add_KeyLoginHardInfo(value); } remove { remove_KeyLoginHardInfo(value); } }
        /// <summary>
        /// Forwards KeyAuthorizeSN.
        /// </summary>
        event ISignInEvents_KeyAuthorizeSNEventHandler ISignInEvents_Event.KeyAuthorizeSN { add { add_KeyAuthorizeSN(value); } remove { remove_KeyAuthorizeSN(value); } }
        /// <summary>
        /// Forwards KeyLoginStatusSN.
        /// </summary>
        event ISignInEvents_KeyLoginStatusSNEventHandler ISignInEvents_Event.KeyLoginStatusSN { add { add_KeyLoginStatusSN(value); } remove { remove_KeyLoginStatusSN(value); } }
        /// <summary>
        /// Forwards KeyStatusSN.
        /// </summary>
        event ISignInEvents_KeyStatusSNEventHandler ISignInEvents_Event.KeyStatusSN { add { add_KeyStatusSN(value); } remove { remove_KeyStatusSN(value); } }
        /// <summary>
        /// Forwards KeyLoginInfoSN.
        /// </summary>
        event ISignInEvents_KeyLoginInfoSNEventHandler ISignInEvents_Event.KeyLoginInfoSN { add { add_KeyLoginInfoSN(value); } remove { remove_KeyLoginInfoSN(value); } }
        /// <summary>
        /// Unadvises every sink helper and releases the connection point (called by Dispose).
        /// </summary>
        private void Finalize()
        {
            // One lock covers teardown for all eleven SignIn events.
            lock (this)
            {
                // Returns if already torn down.
                if (m_ConnectionPoint == null) return;
                // Unadvises every SignIn sink helper by cookie.
                if (m_aEventSinkHelpers != null)
                    foreach (ISignInEvents_SinkHelper helper in m_aEventSinkHelpers)
                        m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                // Releases the connection point.
                Marshal.ReleaseComObject(m_ConnectionPoint);
                // Clears the connection point.
                m_ConnectionPoint = null;
                // Clears the list.
                m_aEventSinkHelpers = null;
            }
        }
    }
    internal sealed partial class ITrueFalseEvents_EventProvider
    {
        /// <summary>
        /// Forwards KeyStatus.
        /// </summary>
        event ITrueFalseEvents_KeyStatusEventHandler ITrueFalseEvents_Event.KeyStatus { add { add_KeyStatus(value); } remove { remove_KeyStatus(value); } }
        /// <summary>
        /// Forwards KeyStatusSN.
        /// </summary>
        event ITrueFalseEvents_KeyStatusSNEventHandler ITrueFalseEvents_Event.KeyStatusSN { add { add_KeyStatusSN(value); } remove { remove_KeyStatusSN(value); } }
        /// <summary>
        /// Unadvises every sink helper and releases the connection point (called by Dispose).
        /// </summary>
        private void Finalize()
        {
            // Locks the TrueFalse provider.
            lock (this)
            {
                // The guard.
                if (m_ConnectionPoint == null) return;
                // Unadvises each helper.
                if (m_aEventSinkHelpers != null)
                    foreach (ITrueFalseEvents_SinkHelper helper in m_aEventSinkHelpers)
                        m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                // Releases after the unadvise loop.
                Marshal.ReleaseComObject(m_ConnectionPoint);
                // Clears the connection point.
                m_ConnectionPoint = null;
                // Clears the list.
                m_aEventSinkHelpers = null;
            }
        }
    }
    internal sealed partial class IVoteEvents_EventProvider
    {
        /// <summary>
        /// Unadvises every sink helper and releases the connection point (called by Dispose).
        /// </summary>
        private void Finalize()
        {
            // Teardown under the lock for the Vote provider.
            lock (this)
            {
                // Returns when nothing is connected.
                if (m_ConnectionPoint == null) return;
                // Unadvises each Vote sink helper's cookie.
                if (m_aEventSinkHelpers != null)
                    foreach (IVoteEvents_SinkHelper helper in m_aEventSinkHelpers)
                        m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                // Releases the connection point.
                Marshal.ReleaseComObject(m_ConnectionPoint);
                // Clears the connection point.
                m_ConnectionPoint = null;
                // Clears the list.
                m_aEventSinkHelpers = null;
            }
        }
    }
    internal sealed partial class IWordStockEvents_EventProvider
    {
        /// <summary>
        /// Forwards the single DataDownload event.
        /// </summary>
        event IWordStockEvents_DataDownloadEventHandler IWordStockEvents_Event.DataDownload { add { add_DataDownload(value); } remove { remove_DataDownload(value); } }
        /// <summary>
        /// Unadvises every sink helper and releases the connection point (called by Dispose).
        /// </summary>
        private void Finalize()
        {
            // Locks the WordStock provider.
            lock (this)
            {
                // The early exit.
                if (m_ConnectionPoint == null) return;
                // Unadvises each cookie.
                if (m_aEventSinkHelpers != null)
                    foreach (IWordStockEvents_SinkHelper helper in m_aEventSinkHelpers)
                        m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                // Releases the connection point.
                Marshal.ReleaseComObject(m_ConnectionPoint);
                // Clears the connection point.
                m_ConnectionPoint = null;
                // Clears the list.
                m_aEventSinkHelpers = null;
            }
        }
    }
    public partial class AvoidItemsDownloadClass
    {
        /// <summary>
        /// The event is declared extern with no accessor bodies, and virtual so that a derived
        /// class can override it. Its name and delegate type match
        /// IAvoidItemsDownloadEvents_Event.DataDownload.
        /// </summary>
        public virtual extern event IAvoidItemsDownloadEvents_DataDownloadEventHandler DataDownload;
    }
    public partial class BaseConnectionClass
    {
        /// <summary>
        /// Each event here repeats an event of IBaseConnectionEvents_Event, with the same name and
        /// delegate type.
        /// </summary>
        public virtual extern event IBaseConnectionEvents_BaseOnLineEventHandler BaseOnLine;
        public virtual extern event IBaseConnectionEvents_OutputDataEventHandler OutputData;
        public virtual extern event IBaseConnectionEvents_InputDataEventHandler InputData;
    }
    public partial class BaseManageClass
    {
        /// <summary>
        /// The seventeen extern events follow the order of IBaseManageEvents_Event.
        /// </summary>
        public virtual extern event IBaseManageEvents_BasicFeatureEventHandler BasicFeature;
        public virtual extern event IBaseManageEvents_BaseConfigEventHandler BaseConfig;
        public virtual extern event IBaseManageEvents_BaseModelInfoEventHandler BaseModelInfo;
        /// <summary>
        /// Uses the delegate declared above with an int followed by two strings.
        /// </summary>
        public virtual extern event IBaseManageEvents_BaseSoftDogEventHandler BaseSoftDog;
        /// <summary>
        /// Uses the four-int plus string delegate declared above.
        /// </summary>
        public virtual extern event IBaseManageEvents_MatchStatusEventHandler MatchStatus;
        public virtual extern event IBaseManageEvents_ChannelEvaluateEventHandler ChannelEvaluate;
        public virtual extern event IBaseManageEvents_BaseIPAddressEventHandler BaseIPAddress;
        public virtual extern event IBaseManageEvents_BaseMACAddressEventHandler BaseMACAddress;
        public virtual extern event IBaseManageEvents_BaseMatchCodeEventHandler BaseMatchCode;
        public virtual extern event IBaseManageEvents_BaseAddConfigEventHandler BaseAddConfig;
        public virtual extern event IBaseManageEvents_BaseMultichannelEventHandler BaseMultichannel;
        public virtual extern event IBaseManageEvents_BaseEnabledMobileBaseEventHandler BaseEnabledMobileBase;
        /// <summary>
        /// Uses the delegate declared above with an int followed by a string.
        /// </summary>
        public virtual extern event IBaseManageEvents_BaseSubnetMaskEventHandler BaseSubnetMask;
        public virtual extern event IBaseManageEvents_BaseGatewayAddressEventHandler BaseGatewayAddress;
        public virtual extern event IBaseManageEvents_ChannelInterferenceEventHandler ChannelInterference;
        public virtual extern event IBaseManageEvents_ChannelAutoChangeEventHandler ChannelAutoChange;
        public virtual extern event IBaseManageEvents_BaseModelInfoExEventHandler BaseModelInfoEx;
    }
    public partial class BatchEvaluationClass
    {
        /// <summary>
        /// Matches IBatchEvaluationEvents_Event.KeyStatus.
        /// </summary>
        public virtual extern event IBatchEvaluationEvents_KeyStatusEventHandler KeyStatus;
        /// <summary>
        /// Matches IBatchEvaluationEvents_Event.DataDownload.
        /// </summary>
        public virtual extern event IBatchEvaluationEvents_DataDownloadEventHandler DataDownload;
    }
    public partial class BatchScoreClass
    {
        /// <summary>
        /// Matches the BatchScore KeyStatus event.
        /// </summary>
        public virtual extern event IBatchScoreEvents_KeyStatusEventHandler KeyStatus;
        /// <summary>
        /// Matches the BatchScore DataDownload event.
        /// </summary>
        public virtual extern event IBatchScoreEvents_DataDownloadEventHandler DataDownload;
    }
    public partial class BatchVoteClass
    {
        /// <summary>
        /// Matches the BatchVote KeyStatus event.
        /// </summary>
        public virtual extern event IBatchVoteEvents_KeyStatusEventHandler KeyStatus;
        /// <summary>
        /// Matches the BatchVote DataDownload event.
        /// </summary>
        public virtual extern event IBatchVoteEvents_DataDownloadEventHandler DataDownload;
    }
    public partial class BusinessResearchClass
    {
        /// <summary>
        /// Extern and virtual, like the other class events.
        /// </summary>
        public virtual extern event IBusinessResearchEvents_KeyStatusEventHandler KeyStatus;
        public virtual extern event IBusinessResearchEvents_DataDownloadEventHandler DataDownload;
    }
    public partial class ChoicesClass
    {
        /// <summary>
        /// Matches IChoicesEvents_Event.KeyStatus.
        /// </summary>
        public virtual extern event IChoicesEvents_KeyStatusEventHandler KeyStatus;
        /// <summary>
        /// Matches IChoicesEvents_Event.KeyStatusSN.
        /// </summary>
        public virtual extern event IChoicesEvents_KeyStatusSNEventHandler KeyStatusSN;
    }
    public partial class ClozeClass
    {
        /// <summary>
        /// The single Cloze event.
        /// </summary>
        public virtual extern event IClozeEvents_KeyStatusEventHandler KeyStatus;
    }
    public partial class DataCaptureClass
    {
        /// <summary>
        /// Matches ResetCaptureStatus.
        /// </summary>
        public virtual extern event IDataCaptureEvents_ResetCaptureStatusEventHandler ResetCaptureStatus;
        public virtual extern event IDataCaptureEvents_DirectTransferEventHandler DirectTransfer;
        public virtual extern event IDataCaptureEvents_TimeTransferEventHandler TimeTransfer;
    }
    public partial class DeskBrandClass
    {
        /// <summary>
        /// The four DeskBrand events follow the order of their _Event interface.
        /// </summary>
        public virtual extern event IDeskBrandEvents_LampSwitchStatusEventHandler LampSwitchStatus;
        public virtual extern event IDeskBrandEvents_LampConfigEventHandler LampConfig;
        public virtual extern event IDeskBrandEvents_TimeStatusEventHandler TimeStatus;
        public virtual extern event IDeskBrandEvents_ScoreStatusEventHandler ScoreStatus;
    }
    public partial class ElectionClass
    {
        /// <summary>
        /// The four Election events.
        /// </summary>
        public virtual extern event IElectionEvents_KeyStatusEventHandler KeyStatus;
        public virtual extern event IElectionEvents_DataDownloadEventHandler DataDownload;
        public virtual extern event IElectionEvents_ElectorEventHandler Elector;
        public virtual extern event IElectionEvents_ReferrerEventHandler Referrer;
    }
    public partial class EvaluationClass
    {
        /// <summary>
        /// The three Evaluation events.
        /// </summary>
        public virtual extern event IEvaluationEvents_KeyStatusEventHandler KeyStatus;
        public virtual extern event IEvaluationEvents_DataDownloadEventHandler DataDownload;
        public virtual extern event IEvaluationEvents_KeyStatusSNEventHandler KeyStatusSN;
    }
    public partial class EvaluationRuleExplainClass
    {
        /// <summary>
        /// The single EvaluationRuleExplain event.
        /// </summary>
        public virtual extern event IEvaluationRuleExplainEvents_DataDownloadEventHandler DataDownload;
    }
    public partial class ExaminationClass
    {
        /// <summary>
        /// The four Examination events, the same four that IExaminationEvents_Event lists.
        /// </summary>
        public virtual extern event IExaminationEvents_ExamProgressEventHandler ExamProgress;
        public virtual extern event IExaminationEvents_ExamResultEventHandler ExamResult;
        public virtual extern event IExaminationEvents_SubmittedAdvanceEventHandler SubmittedAdvance;
        public virtual extern event IExaminationEvents_SubmittedDataSNEventHandler SubmittedDataSN;
    }
    public partial class FileDownloadClass
    {
        /// <summary>
        /// The single FileDownload event.
        /// </summary>
        public virtual extern event IFileDownloadEvents_DataDownloadEventHandler DataDownload;
    }
    public partial class GradeClass
    {
        /// <summary>
        /// The two Grade events.
        /// </summary>
        public virtual extern event IGradeEvents_KeyStatusEventHandler KeyStatus;
        public virtual extern event IGradeEvents_KeyStatusSNEventHandler KeyStatusSN;
    }
    public partial class HardwareMonitorClass
    {
        /// <summary>
        /// The two HardwareMonitor events.
        /// </summary>
        public virtual extern event IHardwareMonitorEvents_KeyStatusEventHandler KeyStatus;
        public virtual extern event IHardwareMonitorEvents_KeyStatusSNEventHandler KeyStatusSN;
    }
    public partial class HardwareTestClass
    {
        /// <summary>
        /// The four HardwareTest events.
        /// </summary>
        public virtual extern event IHardwareTestEvents_KeyTestStatusEventHandler KeyTestStatus;
        public virtual extern event IHardwareTestEvents_KeyMonitorStatusEventHandler KeyMonitorStatus;
        public virtual extern event IHardwareTestEvents_KeyTestStatusSNEventHandler KeyTestStatusSN;
        public virtual extern event IHardwareTestEvents_KeyMonitorStatusSNEventHandler KeyMonitorStatusSN;
    }
    public partial class HomeworkClass
    {
        /// <summary>
        /// The two Homework events.
        /// </summary>
        public virtual extern event IHomeworkEvents_HomeworkResultEventHandler HomeworkResult;
        public virtual extern event IHomeworkEvents_DataDownloadEventHandler DataDownload;
    }
    public partial class KeypadManageClass
    {
        /// <summary>
        /// The six KeypadManage events, including KeyStudnetID under that exact name.
        /// </summary>
        public virtual extern event IKeypadManageEvents_KeyConfigEventHandler KeyConfig;
        public virtual extern event IKeypadManageEvents_KeyModelInfoEventHandler KeyModelInfo;
        public virtual extern event IKeypadManageEvents_KeyCommTestEventHandler KeyCommTest;
        public virtual extern event IKeypadManageEvents_KeyConfigMatchModeEventHandler KeyConfigMatchMode;
        public virtual extern event IKeypadManageEvents_KeyStudentNameEventHandler KeyStudentName;
        public virtual extern event IKeypadManageEvents_KeyStudnetIDEventHandler KeyStudnetID;
    }
    public partial class MessageClass
    {
        /// <summary>
        /// The two Message events.
        /// </summary>
        public virtual extern event IMessageEvents_KeyStatusEventHandler KeyStatus;
        public virtual extern event IMessageEvents_ReceiveMessageEventHandler ReceiveMessage;
    }
    public partial class MobileBaseManageClass
    {
        /// <summary>
        /// The single MobileBaseManage event.
        /// </summary>
        public virtual extern event IMobileBaseManageEvents_EnabledEventHandler Enabled;
    }
    public partial class MultipleAssessClass
    {
        /// <summary>
        /// The two MultipleAssess events.
        /// </summary>
        public virtual extern event IMultipleAssessEvents_KeyStatusEventHandler KeyStatus;
        public virtual extern event IMultipleAssessEvents_DataDownloadEventHandler DataDownload;
    }
    public partial class NumberClass
    {
        /// <summary>
        /// The two Number events.
        /// </summary>
        public virtual extern event INumberEvents_KeyStatusEventHandler KeyStatus;
        public virtual extern event INumberEvents_KeyStatusSNEventHandler KeyStatusSN;
    }
    public partial class RequestClass
    {
        /// <summary>
        /// The two Request events.
        /// </summary>
        public virtual extern event IRequestEvents_KeyStatusEventHandler KeyStatus;
        public virtual extern event IRequestEvents_ChairControlEventHandler ChairControl;
    }
    public partial class RushAnswerClass
    {
        /// <summary>
        /// The two RushAnswer events.
        /// </summary>
        public virtual extern event IRushAnswerEvents_KeyStatusEventHandler KeyStatus;
        public virtual extern event IRushAnswerEvents_KeyStatusSNEventHandler KeyStatusSN;
    }
    public partial class ScoreClass
    {
        /// <summary>
        /// The four Score events.
        /// </summary>
        public virtual extern event IScoreEvents_KeyStatusEventHandler KeyStatus;
        public virtual extern event IScoreEvents_KeyCleanRecordEventHandler KeyCleanRecord;
        public virtual extern event IScoreEvents_KeyBatchStatusEventHandler KeyBatchStatus;
        public virtual extern event IScoreEvents_KeyStatusSNEventHandler KeyStatusSN;
    }
    public partial class ScoreRuleExplainClass
    {
        /// <summary>
        /// The single ScoreRuleExplain event.
        /// </summary>
        public virtual extern event IScoreRuleExplainEvents_DataDownloadEventHandler DataDownload;
    }
    public partial class SelfExerciseClass
    {
        /// <summary>
        /// The single SelfExercise event.
        /// </summary>
        public virtual extern event ISelfExerciseEvents_DataDownloadEventHandler DataDownload;
    }
    public partial class SequenceClass
    {
        /// <summary>
        /// The two Sequence events.
        /// </summary>
        public virtual extern event ISequenceEvents_KeyStatusEventHandler KeyStatus;
        public virtual extern event ISequenceEvents_KeyStatusSNEventHandler KeyStatusSN;
    }
    public partial class SignInClass
    {
        /// <summary>
        /// The eleven SignIn events, in the same order as ISignInEvents_Event.
        /// </summary>
        public virtual extern event ISignInEvents_KeyStatusEventHandler KeyStatus;
        public virtual extern event ISignInEvents_KeyAuthorizeEventHandler KeyAuthorize;
        public virtual extern event ISignInEvents_BackgroundSignInStatusEventHandler BackgroundSignInStatus;
        public virtual extern event ISignInEvents_KeyPressStatusEventHandler KeyPressStatus;
        public virtual extern event ISignInEvents_KeyLoginStatusEventHandler KeyLoginStatus;
        public virtual extern event ISignInEvents_DynamicIDEventHandler DynamicID;
        public virtual extern event ISignInEvents_KeyLoginHardInfoEventHandler KeyLoginHardInfo;
        public virtual extern event ISignInEvents_KeyAuthorizeSNEventHandler KeyAuthorizeSN;
        public virtual extern event ISignInEvents_KeyLoginStatusSNEventHandler KeyLoginStatusSN;
        public virtual extern event ISignInEvents_KeyStatusSNEventHandler KeyStatusSN;
        public virtual extern event ISignInEvents_KeyLoginInfoSNEventHandler KeyLoginInfoSN;
    }
    public partial class TrueFalseClass
    {
        /// <summary>
        /// The two TrueFalse events.
        /// </summary>
        public virtual extern event ITrueFalseEvents_KeyStatusEventHandler KeyStatus;
        public virtual extern event ITrueFalseEvents_KeyStatusSNEventHandler KeyStatusSN;
    }
    public partial class VoteClass
    {
        /// <summary>
        /// The two Vote events.
        /// </summary>
        public virtual extern event IVoteEvents_KeyStatusEventHandler KeyStatus;
        public virtual extern event IVoteEvents_KeyStatusSNEventHandler KeyStatusSN;
    }
    public partial class WordStockClass
    {
        /// <summary>
        /// The single WordStock event, matching IWordStockEvents_Event.DataDownload.
        /// </summary>
        public virtual extern event IWordStockEvents_DataDownloadEventHandler DataDownload;
    }
}
