namespace TorteNix
{

    [System.Runtime.InteropServices.ComImport()]
    [System.Runtime.InteropServices.ComSourceInterfaces(typeof(TorteNix.IBusinessResearchEvents))]
    [System.Runtime.InteropServices.Guid("C05BE959-02F5-4BC8-A940-C9C6CA848388")]
    [System.Runtime.InteropServices.TypeLibType(System.Runtime.InteropServices.TypeLibTypeFlags.FCanCreate)]
    [System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)]
    public partial class BusinessResearchClass : TorteNix.IBusinessResearch, TorteNix.BusinessResearch, TorteNix.IBusinessResearchEvents_Event
    {

        //
        // System.Void BusinessResearchClass.let_BaseConnection(TorteNix.BaseConnection Value)
        //
        [System.Runtime.InteropServices.DispId(201)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.CompilerServices.SpecialName()]
        public virtual extern void let_BaseConnection([System.Runtime.InteropServices.In()][System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] TorteNix.BaseConnection Value);

        //
        // System.String BusinessResearchClass.StartDownloadItems(System.String KeyIDs, System.Object DataBuf)
        //
        [System.Runtime.InteropServices.DispId(207)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
        public virtual extern string StartDownloadItems([System.Runtime.InteropServices.In()][System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string KeyIDs, [System.Runtime.InteropServices.In()][System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object DataBuf);

        //
        // System.String BusinessResearchClass.StartDownloadRandomItems(System.String KeyIDs, System.Object DataBuf)
        //
        [System.Runtime.InteropServices.DispId(208)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
        public virtual extern string StartDownloadRandomItems([System.Runtime.InteropServices.In()][System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string KeyIDs, [System.Runtime.InteropServices.In()][System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object DataBuf);

        //
        // System.Void BusinessResearchClass.StopDownload()
        //
        [System.Runtime.InteropServices.DispId(209)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        public virtual extern void StopDownload();

        //
        // System.String BusinessResearchClass.Start()
        //
        [System.Runtime.InteropServices.DispId(213)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
        public virtual extern string Start();

        //
        // System.String BusinessResearchClass.Stop()
        //
        [System.Runtime.InteropServices.DispId(214)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
        public virtual extern string Stop();
    }

    /// <summary>
    /// ChoicesClass is the COM-imported multiple-choice session. let_BaseConnection is the
    /// property-put accessor, marked SpecialName, and it takes the connection as a COM interface
    /// pointer. Start and Stop return BSTRs and sit at DispIds 202 and 203.
    /// </summary>
    [System.Runtime.InteropServices.ComImport()]
    [System.Runtime.InteropServices.Guid("9756316C-F70F-4CED-9351-E423EA443F65")]
    [System.Runtime.InteropServices.TypeLibType(System.Runtime.InteropServices.TypeLibTypeFlags.FCanCreate)]
    [System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)]
    [System.Runtime.InteropServices.ComSourceInterfaces(typeof(TorteNix.IChoicesEvents))]
    public partial class ChoicesClass : TorteNix.IChoices, TorteNix.Choices, TorteNix.IChoicesEvents_Event
    {

        //
        // System.Void ChoicesClass.let_BaseConnection(TorteNix.BaseConnection Value)
        //
        [System.Runtime.InteropServices.DispId(201)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.CompilerServices.SpecialName()]
        public virtual extern void let_BaseConnection([System.Runtime.InteropServices.In()][System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] TorteNix.BaseConnection Value);

        //
        // System.String ChoicesClass.Start()
        //
        [System.Runtime.InteropServices.DispId(202)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
        public virtual extern string Start();

        //
        // System.String ChoicesClass.Stop()
        //
        [System.Runtime.InteropServices.DispId(203)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
        public virtual extern string Stop();
    }

    /// <summary>
    /// ClozeClass is the COM-imported fill-in session. Its Start and Stop sit at DispIds 203 and
    /// 204, not at 202 and 203 as in ChoicesClass. So dispatch ids cannot be assumed to match
    /// between sibling classes.
    /// </summary>
    [System.Runtime.InteropServices.ComImport()]
    [System.Runtime.InteropServices.Guid("A2983669-FB9C-466A-B3DB-1672E1725A13")]
    [System.Runtime.InteropServices.TypeLibType(System.Runtime.InteropServices.TypeLibTypeFlags.FCanCreate)]
    [System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)]
    [System.Runtime.InteropServices.ComSourceInterfaces(typeof(TorteNix.IClozeEvents))]
    public partial class ClozeClass : TorteNix.ICloze, TorteNix.Cloze, TorteNix.IClozeEvents_Event
    {

        //
        // System.Void ClozeClass.let_BaseConnection(TorteNix.BaseConnection Value)
        //
        [System.Runtime.InteropServices.DispId(201)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.CompilerServices.SpecialName()]
        public virtual extern void let_BaseConnection([System.Runtime.InteropServices.In()][System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] TorteNix.BaseConnection Value);

        //
        // System.String ClozeClass.Start()
        //
        [System.Runtime.InteropServices.DispId(203)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
        public virtual extern string Start();

        //
        // System.String ClozeClass.Stop()
        //
        [System.Runtime.InteropServices.DispId(204)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
        public virtual extern string Stop();
    }

    /// <summary>
    /// DataCaptureClass is the COM-imported capture object. Each method takes an int KeyID and
    /// returns void, so outcomes are visible only through the IDataCaptureEvents source interface.
    /// SetDirectTransfer and SetTimeTransfer set the transfer mode for a key. SetTimeTransfer also
    /// passes Interval as a plain int. Its unit is defined on the COM side. ResetCapture is a
    /// separate dispatch member at DispId 202.
    /// </summary>
    [System.Runtime.InteropServices.ComImport()]
    [System.Runtime.InteropServices.Guid("0C5A55DE-99C5-4B81-9ED4-3EAD7C3071D5")]
    [System.Runtime.InteropServices.TypeLibType(System.Runtime.InteropServices.TypeLibTypeFlags.FCanCreate)]
    [System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)]
    [System.Runtime.InteropServices.ComSourceInterfaces(typeof(TorteNix.IDataCaptureEvents))]
    public partial class DataCaptureClass : TorteNix.IDataCapture, TorteNix.DataCapture, TorteNix.IDataCaptureEvents_Event
    {

        //
        // System.Void DataCaptureClass.let_BaseConnection(TorteNix.BaseConnection Value)
        //
        [System.Runtime.InteropServices.DispId(201)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.CompilerServices.SpecialName()]
        public virtual extern void let_BaseConnection([System.Runtime.InteropServices.In()][System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] TorteNix.BaseConnection Value);

        //
        // System.Void DataCaptureClass.ResetCapture(System.Int32 KeyID)
        //
        [System.Runtime.InteropServices.DispId(202)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        public virtual extern void ResetCapture([System.Runtime.InteropServices.In()] int KeyID);

        //
        // System.Void DataCaptureClass.SetDirectTransfer(System.Int32 KeyID)
        //
        [System.Runtime.InteropServices.DispId(203)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        public virtual extern void SetDirectTransfer([System.Runtime.InteropServices.In()] int KeyID);

        //
        // System.Void DataCaptureClass.SetTimeTransfer(System.Int32 KeyID, System.Int32 Interval)
        //
        [System.Runtime.InteropServices.DispId(204)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        public virtual extern void SetTimeTransfer([System.Runtime.InteropServices.In()] int KeyID, [System.Runtime.InteropServices.In()] int Interval);
    }

    /// <summary>
    /// DeskBrandClass is the COM-imported object for desk lamps, timers and scores. Every method
    /// returns void, so these calls hand back no status. Any answer from the hardware would have to
    /// come through the IDeskBrandEvents source interface, which ComSourceInterfaces wires to the
    /// managed events on IDeskBrandEvents_Event. Subscribe to those events before calling
    /// LampGetConfig or LampSwitchConfig, or their results can be missed. LampSetConfig and
    /// LampSwitch share one parameter shape: KeyID, Mode, Mode1 and a BSTR LampStatus. Their
    /// dispatch ids differ, so swapping the calls is not caught at compile time. LampSwitchZone
    /// takes KeyLamps and Zone rather than a KeyID. SetTime is at DispId 211 and SetScore at 212,
    /// and those ids must stay as they are. SetScore passes Score and LEDSwitch as BSTR strings and
    /// FlashLED as an int.
    /// </summary>
    [System.Runtime.InteropServices.ComImport()]
    [System.Runtime.InteropServices.Guid("49544096-4F40-455D-976E-A374733E53F6")]
    [System.Runtime.InteropServices.TypeLibType(System.Runtime.InteropServices.TypeLibTypeFlags.FCanCreate)]
    [System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)]
    [System.Runtime.InteropServices.ComSourceInterfaces(typeof(TorteNix.IDeskBrandEvents))]
    public partial class DeskBrandClass : TorteNix.IDeskBrand, TorteNix.DeskBrand, TorteNix.IDeskBrandEvents_Event
    {

        //
        // System.Void DeskBrandClass.let_BaseConnection(TorteNix.BaseConnection Value)
        //
        [System.Runtime.InteropServices.DispId(201)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.CompilerServices.SpecialName()]
        public virtual extern void let_BaseConnection([System.Runtime.InteropServices.In()][System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] TorteNix.BaseConnection Value);

        //
        // System.Void DeskBrandClass.LampSetConfig(System.Int32 KeyID, System.Int32 Mode, System.Int32 Mode1, System.String LampStatus)
        //
        [System.Runtime.InteropServices.DispId(202)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        public virtual extern void LampSetConfig([System.Runtime.InteropServices.In()] int KeyID, [System.Runtime.InteropServices.In()] int Mode, [System.Runtime.InteropServices.In()] int Mode1, [System.Runtime.InteropServices.In()][System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string LampStatus);

        //
        // System.Void DeskBrandClass.LampGetConfig(System.Int32 KeyID)
        //
        [System.Runtime.InteropServices.DispId(203)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        public virtual extern void LampGetConfig([System.Runtime.InteropServices.In()] int KeyID);

        //
        // System.Void DeskBrandClass.LampSwitch(System.Int32 KeyID, System.Int32 Mode, System.Int32 Mode1, System.String LampStatus)
        //
        [System.Runtime.InteropServices.DispId(204)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        public virtual extern void LampSwitch([System.Runtime.InteropServices.In()] int KeyID, [System.Runtime.InteropServices.In()] int Mode, [System.Runtime.InteropServices.In()] int Mode1, [System.Runtime.InteropServices.In()][System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string LampStatus);

        //
        // System.Void DeskBrandClass.LampSwitchConfig(System.Int32 KeyID)
        //
        [System.Runtime.InteropServices.DispId(205)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        public virtual extern void LampSwitchConfig([System.Runtime.InteropServices.In()] int KeyID);

        //
        // System.Void DeskBrandClass.LampSwitchZone(System.Int32 KeyLamps, System.Int32 Zone, System.String LampStatus)
        //
        [System.Runtime.InteropServices.DispId(206)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        public virtual extern void LampSwitchZone([System.Runtime.InteropServices.In()] int KeyLamps, [System.Runtime.InteropServices.In()] int Zone, [System.Runtime.InteropServices.In()][System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string LampStatus);

        //
        // System.Void DeskBrandClass.LampSyncKey(System.Int32 KeyID, System.Int32 SyncMode)
        //
        [System.Runtime.InteropServices.DispId(207)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        public virtual extern void LampSyncKey([System.Runtime.InteropServices.In()] int KeyID, [System.Runtime.InteropServices.In()] int SyncMode);

        //
        // System.Void DeskBrandClass.SetTime(System.Int32 KeyID, System.Int32 TimeMode, System.Int32 ShowMode, System.Int32 ShowFormat, System.Int32 TimeLimit)
        //
        [System.Runtime.InteropServices.DispId(211)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        public virtual extern void SetTime([System.Runtime.InteropServices.In()] int KeyID, [System.Runtime.InteropServices.In()] int TimeMode, [System.Runtime.InteropServices.In()] int ShowMode, [System.Runtime.InteropServices.In()] int ShowFormat, [System.Runtime.InteropServices.In()] int TimeLimit);

        //
        // System.Void DeskBrandClass.SetScore(System.Int32 KeyID, System.Int32 ScoreMode, System.Int32 ShowMode, System.String Score, System.Int32 FlashLED, System.String LEDSwitch)
        //
        [System.Runtime.InteropServices.DispId(212)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        public virtual extern void SetScore([System.Runtime.InteropServices.In()] int KeyID, [System.Runtime.InteropServices.In()] int ScoreMode, [System.Runtime.InteropServices.In()] int ShowMode, [System.Runtime.InteropServices.In()][System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string Score, [System.Runtime.InteropServices.In()] int FlashLED, [System.Runtime.InteropServices.In()][System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string LEDSwitch);
    }

    /// <summary>
    /// ElectionClass is the COM-imported election session. It has the same download members as
    /// BusinessResearchClass but at other dispatch ids: 210 and 211 for the downloads, 212 and 213
    /// for Start and Stop, and 214 for StopDownload. Code that moves between the two classes cannot
    /// share DispId constants. DataBuf is marshaled as a VARIANT and KeyIDs as a BSTR. Set
    /// let_BaseConnection before starting.
    /// </summary>
    [System.Runtime.InteropServices.ComImport()]
    [System.Runtime.InteropServices.Guid("5F8DCC1B-420B-42C6-AB8C-F22603BA96B2")]
    [System.Runtime.InteropServices.TypeLibType(System.Runtime.InteropServices.TypeLibTypeFlags.FCanCreate)]
    [System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)]
    [System.Runtime.InteropServices.ComSourceInterfaces(typeof(TorteNix.IElectionEvents))]
    public partial class ElectionClass : TorteNix.IElection, TorteNix.Election, TorteNix.IElectionEvents_Event
    {

        //
        // System.Void ElectionClass.let_BaseConnection(TorteNix.BaseConnection Value)
        //
        [System.Runtime.InteropServices.DispId(201)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.CompilerServices.SpecialName()]
        public virtual extern void let_BaseConnection([System.Runtime.InteropServices.In()][System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] TorteNix.BaseConnection Value);

        //
        // System.String ElectionClass.StartDownloadItems(System.String KeyIDs, System.Object DataBuf)
        //
        [System.Runtime.InteropServices.DispId(210)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
        public virtual extern string StartDownloadItems([System.Runtime.InteropServices.In()][System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string KeyIDs, [System.Runtime.InteropServices.In()][System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object DataBuf);

        //
        // System.String ElectionClass.StartDownloadRandomItems(System.String KeyIDs, System.Object DataBuf)
        //
        [System.Runtime.InteropServices.DispId(211)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
        public virtual extern string StartDownloadRandomItems([System.Runtime.InteropServices.In()][System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string KeyIDs, [System.Runtime.InteropServices.In()][System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object DataBuf);

        //
        // System.String ElectionClass.Start()
        //
        [System.Runtime.InteropServices.DispId(212)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
        public virtual extern string Start();

        //
        // System.String ElectionClass.Stop()
        //
        [System.Runtime.InteropServices.DispId(213)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
        public virtual extern string Stop();

        //
        // System.Void ElectionClass.StopDownload()
        //
        [System.Runtime.InteropServices.DispId(214)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        public virtual extern void StopDownload();
    }

    /// <summary>
    /// EvaluationClass is the COM-imported evaluation session. Start and Stop sit at DispIds 202
    /// and 203. StartDownloadRules, StopDownload and ShowResult sit at 212, 213 and 214, so the ids
    /// are not consecutive and each must be kept as written. StartDownloadRules sends DataBuf as a
    /// VARIANT and KeyIDs as a BSTR. It returns a BSTR. ShowResult takes eleven int arguments in a
    /// fixed positional order: KeyID, Mode, NoKey and then Grade1 through Grade8. Dispatch binds
    /// them by position, so reordering them in the signature silently shifts every value.
    /// </summary>
    [System.Runtime.InteropServices.ComImport()]
    [System.Runtime.InteropServices.Guid("A581E60B-EC2C-43E1-BE9D-77E2DD77D89F")]
    [System.Runtime.InteropServices.TypeLibType(System.Runtime.InteropServices.TypeLibTypeFlags.FCanCreate)]
    [System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)]
    [System.Runtime.InteropServices.ComSourceInterfaces(typeof(TorteNix.IEvaluationEvents))]
    public partial class EvaluationClass : TorteNix.IEvaluation, TorteNix.Evaluation, TorteNix.IEvaluationEvents_Event
    {

        //
        // System.Void EvaluationClass.let_BaseConnection(TorteNix.BaseConnection Value)
        //
        [System.Runtime.InteropServices.DispId(201)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.CompilerServices.SpecialName()]
        public virtual extern void let_BaseConnection([System.Runtime.InteropServices.In()][System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] TorteNix.BaseConnection Value);

        //
        // System.String EvaluationClass.Start()
        //
        [System.Runtime.InteropServices.DispId(202)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
        public virtual extern string Start();

        //
        // System.String EvaluationClass.Stop()
        //
        [System.Runtime.InteropServices.DispId(203)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
        public virtual extern string Stop();

        //
        // System.String EvaluationClass.StartDownloadRules(System.String KeyIDs, System.Object DataBuf)
        //
        [System.Runtime.InteropServices.DispId(212)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
        public virtual extern string StartDownloadRules([System.Runtime.InteropServices.In()][System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string KeyIDs, [System.Runtime.InteropServices.In()][System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object DataBuf);

        //
        // System.Void EvaluationClass.StopDownload()
        //
        [System.Runtime.InteropServices.DispId(213)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        public virtual extern void StopDownload();

        //
        // System.Void EvaluationClass.ShowResult(System.Int32 KeyID, System.Int32 Mode, System.Int32 NoKey, System.Int32 Grade1, System.Int32 Grade2, System.Int32 Grade3, System.Int32 Grade4, System.Int32 Grade5, System.Int32 Grade6, System.Int32 Grade7, System.Int32 Grade8)
        //
        [System.Runtime.InteropServices.DispId(214)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        public virtual extern void ShowResult([System.Runtime.InteropServices.In()] int KeyID, [System.Runtime.InteropServices.In()] int Mode, [System.Runtime.InteropServices.In()] int NoKey, [System.Runtime.InteropServices.In()] int Grade1, [System.Runtime.InteropServices.In()] int Grade2, [System.Runtime.InteropServices.In()] int Grade3, [System.Runtime.InteropServices.In()] int Grade4, [System.Runtime.InteropServices.In()] int Grade5, [System.Runtime.InteropServices.In()] int Grade6, [System.Runtime.InteropServices.In()] int Grade7, [System.Runtime.InteropServices.In()] int Grade8);
    }

    /// <summary>
    /// EvaluationRuleExplainClass is the COM-imported object that downloads rule explanations.
    /// StartDownload takes KeyIDs as a BSTR and DataBuf as a VARIANT, and returns a BSTR.
    /// StopDownload returns nothing. The connection must be set through let_BaseConnection first,
    /// and that member stays at DispId 201 as in every class in this file.
    /// </summary>
    [System.Runtime.InteropServices.ComImport()]
    [System.Runtime.InteropServices.Guid("4C25C649-C913-4C9E-AC59-2843E1F7033D")]
    [System.Runtime.InteropServices.TypeLibType(System.Runtime.InteropServices.TypeLibTypeFlags.FCanCreate)]
    [System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)]
    [System.Runtime.InteropServices.ComSourceInterfaces(typeof(TorteNix.IEvaluationRuleExplainEvents))]
    public partial class EvaluationRuleExplainClass : TorteNix.IEvaluationRuleExplain, TorteNix.EvaluationRuleExplain, TorteNix.IEvaluationRuleExplainEvents_Event
    {

        //
        // System.Void EvaluationRuleExplainClass.let_BaseConnection(TorteNix.BaseConnection Value)
        //
        [System.Runtime.InteropServices.DispId(201)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.CompilerServices.SpecialName()]
        public virtual extern void let_BaseConnection([System.Runtime.InteropServices.In()][System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] TorteNix.BaseConnection Value);

        //
        // System.String EvaluationRuleExplainClass.StartDownload(System.String KeyIDs, System.Object DataBuf)
        //
        [System.Runtime.InteropServices.DispId(202)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
        public virtual extern string StartDownload([System.Runtime.InteropServices.In()][System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string KeyIDs, [System.Runtime.InteropServices.In()][System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object DataBuf);

        //
        // System.Void EvaluationRuleExplainClass.StopDownload()
        //
        [System.Runtime.InteropServices.DispId(203)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        public virtual extern void StopDownload();
    }

    /// <summary>
    /// ExaminationClass is the COM-imported exam session. It has more entry points than the other
    /// session classes, and their dispatch ids run from 206 through 213. These ids belong to the
    /// COM contract and must not be renumbered. Quit returns a BSTR like Start and Stop.
    /// GetExamResult takes a single int KeyID, while GetExamResults takes a BSTR list of key ids.
    /// The two are separate dispatch members, so one cannot stand in for the other. SetPreSubmit
    /// passes Enabled as a plain bool with no MarshalAs attribute. The interop default for that
    /// parameter therefore decides how it is passed to the COM object. ExitExamResults and
    /// ClearCounter return nothing, so no status can be read from them. As with every class here,
    /// let_BaseConnection at DispId 201 should be set before Start.
    /// </summary>
    [System.Runtime.InteropServices.ComImport()]
    [System.Runtime.InteropServices.Guid("AACCB76F-AE0F-4D2B-93EF-12FFDEF64CCA")]
    [System.Runtime.InteropServices.TypeLibType(System.Runtime.InteropServices.TypeLibTypeFlags.FCanCreate)]
    [System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)]
    [System.Runtime.InteropServices.ComSourceInterfaces(typeof(TorteNix.IExaminationEvents))]
    public partial class ExaminationClass : TorteNix.IExamination, TorteNix.Examination, TorteNix.IExaminationEvents_Event
    {

        //
        // System.Void ExaminationClass.let_BaseConnection(TorteNix.BaseConnection Value)
        //
        [System.Runtime.InteropServices.DispId(201)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.CompilerServices.SpecialName()]
        public virtual extern void let_BaseConnection([System.Runtime.InteropServices.In()][System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] TorteNix.BaseConnection Value);

        //
        // System.String ExaminationClass.Start()
        //
        [System.Runtime.InteropServices.DispId(206)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
        public virtual extern string Start();

        //
        // System.String ExaminationClass.Stop()
        //
        [System.Runtime.InteropServices.DispId(207)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
        public virtual extern string Stop();

        //
        // System.String ExaminationClass.Quit()
        //
        [System.Runtime.InteropServices.DispId(208)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
        public virtual extern string Quit();

        //
        // System.Void ExaminationClass.GetExamResult(System.Int32 KeyID)
        //
        [System.Runtime.InteropServices.DispId(209)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        public virtual extern void GetExamResult([System.Runtime.InteropServices.In()] int KeyID);

        //
        // System.Void ExaminationClass.SetPreSubmit(System.Int32 KeyID, System.Boolean Enabled)
        //
        [System.Runtime.InteropServices.DispId(210)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        public virtual extern void SetPreSubmit([System.Runtime.InteropServices.In()] int KeyID, [System.Runtime.InteropServices.In()] bool Enabled);

        //
        // System.Void ExaminationClass.ClearCounter(System.Int32 KeyID)
        //
        [System.Runtime.InteropServices.DispId(211)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        public virtual extern void ClearCounter([System.Runtime.InteropServices.In()] int KeyID);

        //
        // System.Void ExaminationClass.GetExamResults(System.String KeyIDs)
        //
        [System.Runtime.InteropServices.DispId(212)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        public virtual extern void GetExamResults([System.Runtime.InteropServices.In()][System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string KeyIDs);

        //
        // System.Void ExaminationClass.ExitExamResults()
        //
        [System.Runtime.InteropServices.DispId(213)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        public virtual extern void ExitExamResults();
    }

    /// <summary>
    /// FileDownloadClass is the COM-imported file transfer object. Unlike the other download
    /// members, StartDownload takes FileName as a BSTR string rather than a VARIANT data buffer.
    /// The path is passed through unchanged, and the COM object resolves it. StartDownload returns
    /// a BSTR. StopDownload returns void. Progress and completion can only be observed through the
    /// IFileDownloadEvents source interface.
    /// </summary>
    [System.Runtime.InteropServices.ComImport()]
    [System.Runtime.InteropServices.Guid("89D9E030-CFEE-44A2-A09E-0A4C1988363B")]
    [System.Runtime.InteropServices.TypeLibType(System.Runtime.InteropServices.TypeLibTypeFlags.FCanCreate)]
    [System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)]
    [System.Runtime.InteropServices.ComSourceInterfaces(typeof(TorteNix.IFileDownloadEvents))]
    public partial class FileDownloadClass : TorteNix.IFileDownload, TorteNix.FileDownload, TorteNix.IFileDownloadEvents_Event
    {

        //
        // System.Void FileDownloadClass.let_BaseConnection(TorteNix.BaseConnection Value)
        //
        [System.Runtime.InteropServices.DispId(201)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.CompilerServices.SpecialName()]
        public virtual extern void let_BaseConnection([System.Runtime.InteropServices.In()][System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] TorteNix.BaseConnection Value);

        //
        // System.String FileDownloadClass.StartDownload(System.String KeyIDs, System.String FileName)
        //
        [System.Runtime.InteropServices.DispId(202)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
        public virtual extern string StartDownload([System.Runtime.InteropServices.In()][System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string KeyIDs, [System.Runtime.InteropServices.In()][System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string FileName);

        //
        // System.Void FileDownloadClass.StopDownload()
        //
        [System.Runtime.InteropServices.DispId(203)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        public virtual extern void StopDownload();
    }

    /// <summary>
    /// GradeClass is the COM-imported grading session. It has let_BaseConnection at 201, Start at
    /// 202 and Stop at 203. Both Start and Stop return a BSTR that arrives as a managed string.
    /// </summary>
    [System.Runtime.InteropServices.ComImport()]
    [System.Runtime.InteropServices.Guid("805C5ABB-511F-4912-8FE0-640DC221BDBD")]
    [System.Runtime.InteropServices.TypeLibType(System.Runtime.InteropServices.TypeLibTypeFlags.FCanCreate)]
    [System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)]
    [System.Runtime.InteropServices.ComSourceInterfaces(typeof(TorteNix.IGradeEvents))]
    public partial class GradeClass : TorteNix.IGrade, TorteNix.Grade, TorteNix.IGradeEvents_Event
    {

        //
        // System.Void GradeClass.let_BaseConnection(TorteNix.BaseConnection Value)
        //
        [System.Runtime.InteropServices.DispId(201)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.CompilerServices.SpecialName()]
        public virtual extern void let_BaseConnection([System.Runtime.InteropServices.In()][System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] TorteNix.BaseConnection Value);

        //
        // System.String GradeClass.Start()
        //
        [System.Runtime.InteropServices.DispId(202)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
        public virtual extern string Start();

        //
        // System.String GradeClass.Stop()
        //
        [System.Runtime.InteropServices.DispId(203)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
        public virtual extern string Stop();
    }

    /// <summary>
    /// HardwareMonitorClass is the COM-imported monitor object. The class itself declares only
    /// let_BaseConnection. Whatever it reports arrives through the IHardwareMonitorEvents source
    /// interface wired by ComSourceInterfaces. The connection must be assigned before anything can
    /// be observed.
    /// </summary>
    [System.Runtime.InteropServices.ComImport()]
    [System.Runtime.InteropServices.Guid("A2B9EDD2-66A4-4D93-8760-E1E40930CF29")]
    [System.Runtime.InteropServices.TypeLibType(System.Runtime.InteropServices.TypeLibTypeFlags.FCanCreate)]
    [System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)]
    [System.Runtime.InteropServices.ComSourceInterfaces(typeof(TorteNix.IHardwareMonitorEvents))]
    public partial class HardwareMonitorClass : TorteNix.IHardwareMonitor, TorteNix.HardwareMonitor, TorteNix.IHardwareMonitorEvents_Event
    {

        //
        // System.Void HardwareMonitorClass.let_BaseConnection(TorteNix.BaseConnection Value)
        //
        [System.Runtime.InteropServices.DispId(201)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.CompilerServices.SpecialName()]
        public virtual extern void let_BaseConnection([System.Runtime.InteropServices.In()][System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] TorteNix.BaseConnection Value);
    }

    /// <summary>
    /// HardwareTestClass is the COM-imported hardware test session. It declares let_BaseConnection
    /// at 201, Start at 202 and Stop at 203. Start and Stop each return a BSTR. Test output is
    /// raised through IHardwareTestEvents.
    /// </summary>
    [System.Runtime.InteropServices.ComImport()]
    [System.Runtime.InteropServices.Guid("DFA5D5F4-BAC5-4813-A7FD-43C735144FD6")]
    [System.Runtime.InteropServices.TypeLibType(System.Runtime.InteropServices.TypeLibTypeFlags.FCanCreate)]
    [System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)]
    [System.Runtime.InteropServices.ComSourceInterfaces(typeof(TorteNix.IHardwareTestEvents))]
    public partial class HardwareTestClass : TorteNix.IHardwareTest, TorteNix.HardwareTest, TorteNix.IHardwareTestEvents_Event
    {

        //
        // System.Void HardwareTestClass.let_BaseConnection(TorteNix.BaseConnection Value)
        //
        [System.Runtime.InteropServices.DispId(201)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.CompilerServices.SpecialName()]
        public virtual extern void let_BaseConnection([System.Runtime.InteropServices.In()][System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] TorteNix.BaseConnection Value);

        //
        // System.String HardwareTestClass.Start()
        //
        [System.Runtime.InteropServices.DispId(202)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
        public virtual extern string Start();

        //
        // System.String HardwareTestClass.Stop()
        //
        [System.Runtime.InteropServices.DispId(203)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
        public virtual extern string Stop();
    }
}
