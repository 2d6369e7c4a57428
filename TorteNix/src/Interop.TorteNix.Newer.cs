// Members of the newer TorteNix SDK that NorroDex (041 MyVote) calls and that the decompiled type
// library of this folder, an older version, lacks: BaseConnection.BaseIP, BaseManage.AutoChangeChannel,
// the BaseConnection properties, KeypadShowKeyInfo, the question settings, and the ChannelInterference,
// ChannelAutoChange and BaseModelInfoEx events. Their DispIds follow on from the older members'.
using System;
using System.Collections;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace TorteNix
{
    [ComVisible(false)]
    public delegate void IBaseManageEvents_ChannelInterferenceEventHandler([In] int BaseID, [In] int ChannelNo);
    [ComVisible(false)]
    public delegate void IBaseManageEvents_ChannelAutoChangeEventHandler([In] int BaseID, [In] int ChannelNo);
    [ComVisible(false)]
    public delegate void IBaseManageEvents_BaseModelInfoExEventHandler([In] int BaseID, [In] int HModel, [In, MarshalAs(UnmanagedType.BStr)] string HVer, [In, MarshalAs(UnmanagedType.BStr)] string SVer, [In, MarshalAs(UnmanagedType.BStr)] string HSerial);

    public sealed partial class IBaseManageEvents_SinkHelper
    {
        public IBaseManageEvents_ChannelInterferenceEventHandler m_ChannelInterferenceDelegate;
        public IBaseManageEvents_ChannelAutoChangeEventHandler m_ChannelAutoChangeDelegate;
        public IBaseManageEvents_BaseModelInfoExEventHandler m_BaseModelInfoExDelegate;

        /// <summary>
        /// With the delegate null the call is dropped, so the source can raise these events whether
        /// or not a handler was added.
        /// </summary>
        public void ChannelInterference(int BaseID, int ChannelNo) {
            if (m_ChannelInterferenceDelegate != null) m_ChannelInterferenceDelegate(BaseID, ChannelNo);
        }

        public void ChannelAutoChange(int BaseID, int ChannelNo) {
            if (m_ChannelAutoChangeDelegate != null) m_ChannelAutoChangeDelegate(BaseID, ChannelNo);
        }

        /// <summary>
        /// The five values pass on in the order of the handler's parameters; swapping HVer, SVer
        /// and HSerial would still compile, since all three are strings, yet every handler would
        /// get the wrong text.
        /// </summary>
        public void BaseModelInfoEx(int BaseID, int HModel, string HVer, string SVer, string HSerial) {
            if (m_BaseModelInfoExDelegate != null) m_BaseModelInfoExDelegate(BaseID, HModel, HVer, SVer, HSerial);
        }
    }

    internal sealed partial class IBaseManageEvents_EventProvider
    {
        /// <summary>
        /// Advises a new sink helper that carries one handler, as the accessors of the older events do.
        /// </summary>
        private void AdviseSink(Action<IBaseManageEvents_SinkHelper> setDelegate)
        {
            // Locking on the provider keeps advising and unadvising on one provider from
            // interleaving, so Init runs only once for each change from no sinks to some.
            lock (this)
            {
                // A null connection point means no sink has been advised yet, or the last one was
                // removed; Init looks it up again and makes a fresh helper list.
                if (this.m_ConnectionPoint == null) this.Init();
                IBaseManageEvents_SinkHelper helper = new IBaseManageEvents_SinkHelper();
                int dwCookie = 0;
                // Advise runs before the handler is stored, so an event arriving in between meets
                // a null delegate and is dropped. If Advise throws, the helper never reaches the
                // list, so every listed helper has a cookie.
                this.m_ConnectionPoint.Advise(helper, out dwCookie);
                helper.m_dwCookie = dwCookie;
                // setDelegate is the event accessor's lambda, which stores the one handler into
                // this event's field of the new helper.
                setDelegate(helper);
                this.m_aEventSinkHelpers.Add(helper);
            }
        }

        /// <summary>
        /// Unadvises the first sink helper that carries the handler; the last one releases the connection point.
        /// </summary>
        private void UnadviseSink(Func<IBaseManageEvents_SinkHelper, bool> carries)
        {
            lock (this)
            {
                if (this.m_aEventSinkHelpers == null) return;
                // Count is read once, before anything is removed. The loop breaks right after a
                // removal, so this stale bound is never used again, and count <= 1 then means the
                // list has just become empty. Example: with two helpers, count is 2 and the first
                // removal keeps the connection; the next call sees count 1 and releases it.
                int count = this.m_aEventSinkHelpers.Count;
                for (int i = 0; i < count; i++)
                {
                    IBaseManageEvents_SinkHelper helper = (IBaseManageEvents_SinkHelper)this.m_aEventSinkHelpers[i];
                    // Only the first helper that carries the handler is detached; helpers made for
                    // other events fail the null test in the predicate and are skipped.
                    if (!carries(helper)) continue;
                    // The helper leaves the list before Unadvise, so if Unadvise throws, the list
                    // no longer refers to it.
                    this.m_aEventSinkHelpers.RemoveAt(i);
                    this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                    if (count <= 1)
                    {
                        // Releasing the connection point and nulling both fields returns the
                        // provider to its unconnected state, so the next AdviseSink runs Init
                        // again.
                        Marshal.ReleaseComObject(this.m_ConnectionPoint);
                        this.m_ConnectionPoint = null;
                        this.m_aEventSinkHelpers = null;
                    }
                    break;
                }
            }
        }

        public event IBaseManageEvents_ChannelInterferenceEventHandler ChannelInterference
        {
            // The lambda captures value, so the helper stores exactly this handler. Adding the
            // same handler twice makes two helpers, and it must be removed twice.
            add { AdviseSink(h => h.m_ChannelInterferenceDelegate = value); }
            // The null check keeps Equals off helpers made for other events. Delegate equality
            // compares target and method, so an equal delegate built later still matches.
            remove { UnadviseSink(h => h.m_ChannelInterferenceDelegate != null && h.m_ChannelInterferenceDelegate.Equals(value)); }
        }

        public event IBaseManageEvents_ChannelAutoChangeEventHandler ChannelAutoChange
        {
            add { AdviseSink(h => h.m_ChannelAutoChangeDelegate = value); }
            remove { UnadviseSink(h => h.m_ChannelAutoChangeDelegate != null && h.m_ChannelAutoChangeDelegate.Equals(value)); }
        }

        public event IBaseManageEvents_BaseModelInfoExEventHandler BaseModelInfoEx
        {
            add { AdviseSink(h => h.m_BaseModelInfoExDelegate = value); }
            remove { UnadviseSink(h => h.m_BaseModelInfoExDelegate != null && h.m_BaseModelInfoExDelegate.Equals(value)); }
        }
    }

    public partial class BaseConnectionClass
    {
        /// <summary>
        /// Setter only: an address can be written to the COM object but not read back through this
        /// property.
        /// </summary>
        [DispId(203)]
        public virtual extern string BaseIP { [param: In, MarshalAs(UnmanagedType.BStr)] set; }
    }

    public partial class BaseManageClass
    {
        /// <summary>
        /// DispId 230 is the dispatch identifier the call goes by. The method has no managed body;
        /// the runtime supplies the call into the COM object.
        /// </summary>
        [DispId(230)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        public virtual extern void AutoChangeChannel([In] int BaseID);
        /// <summary>
        /// The connection object crosses as an interface pointer both when read and when written.
        /// </summary>
        [DispId(231)]
        public virtual extern BaseConnection BaseConnection { [return: MarshalAs(UnmanagedType.Interface)] get; [param: In, MarshalAs(UnmanagedType.Interface)] set; }
    }

    public partial interface IKeypadManage
    {
        /// <summary>
        /// These DispIds equal the ones on KeypadManageClass; change both sides together, or the
        /// interface and the class name different dispatch members.
        /// </summary>
        [DispId(240)]
        BaseConnection BaseConnection { [return: MarshalAs(UnmanagedType.Interface)] get; [param: In, MarshalAs(UnmanagedType.Interface)] set; }
        /// <summary>
        /// KeyID and ShowMode pass as plain ints, with no range checked on this side.
        /// </summary>
        [DispId(241)]
        void KeypadShowKeyInfo([In] int KeyID, [In] int ShowMode);
    }

    public partial class KeypadManageClass
    {
        [DispId(240)]
        public virtual extern BaseConnection BaseConnection { [return: MarshalAs(UnmanagedType.Interface)] get; [param: In, MarshalAs(UnmanagedType.Interface)] set; }
        [DispId(241)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        public virtual extern void KeypadShowKeyInfo([In] int KeyID, [In] int ShowMode);
    }

    public partial interface ISignIn
    {
        /// <summary>
        /// DispIds 240 to 242 recur in other interfaces; an identifier only has to be unique within
        /// its own interface.
        /// </summary>
        [DispId(240)]
        BaseConnection BaseConnection { [return: MarshalAs(UnmanagedType.Interface)] get; [param: In, MarshalAs(UnmanagedType.Interface)] set; }
        [DispId(241)] int Mode { get; set; }
        [DispId(242)] int StartMode { get; set; }
    }

    public partial class SignInClass
    {
        [DispId(240)]
        public virtual extern BaseConnection BaseConnection { [return: MarshalAs(UnmanagedType.Interface)] get; [param: In, MarshalAs(UnmanagedType.Interface)] set; }
        /// <summary>
        /// Each class property carries the same DispId as its ISignIn counterpart.
        /// </summary>
        [DispId(241)] public virtual extern int Mode { get; set; }
        [DispId(242)] public virtual extern int StartMode { get; set; }
    }

    public partial interface IChoices
    {
        /// <summary>
        /// Numbering here starts at 241. Every setting is a plain int that passes to the COM object
        /// unchecked.
        /// </summary>
        [DispId(241)] int StartMode { get; set; }
        [DispId(242)] int ModifyMode { get; set; }
        [DispId(243)] int LessEnabled { get; set; }
        [DispId(244)] int Options { get; set; }
        [DispId(245)] int OptionsMode { get; set; }
        [DispId(246)] int OptionalN { get; set; }
    }

    public partial class ChoicesClass
    {
        /// <summary>
        /// The DispIds, not the order of declaration, bind these members, and each must equal its
        /// IChoices value.
        /// </summary>
        [DispId(241)] public virtual extern int StartMode { get; set; }
        [DispId(242)] public virtual extern int ModifyMode { get; set; }
        [DispId(243)] public virtual extern int LessEnabled { get; set; }
        [DispId(244)] public virtual extern int Options { get; set; }
        [DispId(245)] public virtual extern int OptionsMode { get; set; }
        [DispId(246)] public virtual extern int OptionalN { get; set; }
    }

    public partial interface ITrueFalse
    {
        /// <summary>
        /// Mode, ModifyMode, SecrecyMode and StartMode are raw ints; no enumeration limits them on
        /// this side.
        /// </summary>
        [DispId(241)] int Mode { get; set; }
        [DispId(242)] int ModifyMode { get; set; }
        [DispId(243)] int SecrecyMode { get; set; }
        [DispId(244)] int StartMode { get; set; }
    }

    public partial class TrueFalseClass
    {
        [DispId(241)] public virtual extern int Mode { get; set; }
        [DispId(242)] public virtual extern int ModifyMode { get; set; }
        [DispId(243)] public virtual extern int SecrecyMode { get; set; }
        [DispId(244)] public virtual extern int StartMode { get; set; }
    }

    public partial interface IGrade
    {
        /// <summary>
        /// NumericalGrade takes 241 here, so StartMode sits at 242, not at 241 as in IChoices.
        /// </summary>
        [DispId(241)] int NumericalGrade { get; set; }
        [DispId(242)] int StartMode { get; set; }
        [DispId(243)] int ModifyMode { get; set; }
        [DispId(244)] int SecrecyMode { get; set; }
    }

    public partial class GradeClass
    {
        [DispId(241)] public virtual extern int NumericalGrade { get; set; }
        [DispId(242)] public virtual extern int StartMode { get; set; }
        [DispId(243)] public virtual extern int ModifyMode { get; set; }
        [DispId(244)] public virtual extern int SecrecyMode { get; set; }
    }

    public partial interface ISequence
    {
        /// <summary>
        /// Seven settings run from 241 to 247 without gaps, matching SequenceClass member for
        /// member.
        /// </summary>
        [DispId(241)] int ModifyMode { get; set; }
        [DispId(242)] int OptionalN { get; set; }
        [DispId(243)] int OptionalCount { get; set; }
        [DispId(244)] int StartMode { get; set; }
        [DispId(245)] int OptionsMode { get; set; }
        [DispId(246)] int LessEnabled { get; set; }
        [DispId(247)] int SecrecyMode { get; set; }
    }

    public partial class SequenceClass
    {
        [DispId(241)] public virtual extern int ModifyMode { get; set; }
        [DispId(242)] public virtual extern int OptionalN { get; set; }
        [DispId(243)] public virtual extern int OptionalCount { get; set; }
        [DispId(244)] public virtual extern int StartMode { get; set; }
        [DispId(245)] public virtual extern int OptionsMode { get; set; }
        [DispId(246)] public virtual extern int LessEnabled { get; set; }
        [DispId(247)] public virtual extern int SecrecyMode { get; set; }
    }

    public partial interface INumber
    {
        /// <summary>
        /// Min and Max are separate settings, and nothing on this side checks that Min is not above
        /// Max.
        /// </summary>
        [DispId(241)] int Min { get; set; }
        [DispId(242)] int Max { get; set; }
        [DispId(243)] int Mode { get; set; }
        [DispId(244)] int ModifyMode { get; set; }
        [DispId(245)] int SecrecyMode { get; set; }
        [DispId(246)] int StartMode { get; set; }
        /// <summary>
        /// Default is an ordinary int property, and any value is passed on as given.
        /// </summary>
        [DispId(247)] int Default { get; set; }
    }

    public partial class NumberClass
    {
        [DispId(241)] public virtual extern int Min { get; set; }
        [DispId(242)] public virtual extern int Max { get; set; }
        [DispId(243)] public virtual extern int Mode { get; set; }
        [DispId(244)] public virtual extern int ModifyMode { get; set; }
        [DispId(245)] public virtual extern int SecrecyMode { get; set; }
        [DispId(246)] public virtual extern int StartMode { get; set; }
        [DispId(247)] public virtual extern int Default { get; set; }
    }

    public partial interface IRushAnswer
    {
        /// <summary>
        /// A single setting, with the same DispId 241 that StartMode carries in IChoices.
        /// </summary>
        [DispId(241)] int StartMode { get; set; }
    }

    public partial class RushAnswerClass
    {
        /// <summary>
        /// Must stay at 241 to match IRushAnswer.StartMode.
        /// </summary>
        [DispId(241)] public virtual extern int StartMode { get; set; }
    }
}
