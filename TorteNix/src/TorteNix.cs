/*
 * Declares managed wrappers for four creatable COM classes, each bound to its registered object by
 * its Guid, so constructing one creates that COM object. Every method is extern with InternalCall,
 * so it has no managed body and the runtime forwards each call to the COM object.
 * ComSourceInterfaces names each class's event interface, and managed handlers subscribe through
 * the matching _Event interface. Each class takes a BaseConnection through the same DispId 201
 * accessor, and BSTR returns arrive as managed strings.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace TorteNix
{
    [ComImport, TypeLibType(TypeLibTypeFlags.FCanCreate), ClassInterface(ClassInterfaceType.None), ComSourceInterfaces("TorteNix.ISignInEvents\0\0"), Guid("9C74A8C8-0F87-40EF-9AD3-D38247D71F32")]
    public partial class SignInClass : ISignIn, SignIn, ISignInEvents_Event
    {
        /// <summary>
        /// SpecialName with the let_ prefix marks this as a property-assignment accessor rather
        /// than a plain method; the value crosses to COM as an interface pointer.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), SpecialName]
        [DispId(201)]
        public extern virtual void let_BaseConnection([In, MarshalAs(UnmanagedType.Interface)] BaseConnection Value);
        /// <summary>
        /// DispId 202 must match the type library, because late-bound callers reach this method by
        /// that number rather than by name.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(202)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public extern virtual string Start();
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(203)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public extern virtual string Stop();
        /// <summary>
        /// Both ints pass by value with no managed range check, so any validation of KeyID or
        /// AuthMode happens inside the COM object.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(207)]
        public extern virtual void SetAuthorize([In] int KeyID, [In] int AuthMode);
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(208)]
        public extern virtual void StopBackgroundSignIn();
        /// <summary>
        /// SerialID is marshalled as a BSTR, and a null managed string crosses as a null BSTR.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(211)]
        public extern virtual void SetDynamicID([In, MarshalAs(UnmanagedType.BStr)] string SerialID, [In] int NewKeyID);
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(212)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public extern virtual string StartLogin();
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(213)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public extern virtual string StopLogin();
        /// <summary>
        /// The four counts pass through unchanged; this wrapper neither totals nor compares them.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(214)]
        public extern virtual void ShowResult([In] int KeyID, [In] int NoArrival, [In] int ShouldArrival, [In] int RealArrival);
        /// <summary>
        /// Ids 209, 210 and 215 are not declared in this class; gaps are harmless because each call
        /// is matched by its own id.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(216)]
        public extern virtual void SetAuthorizeBySN([In, MarshalAs(UnmanagedType.BStr)] string HSerial, [In] int AuthMode);
    }
    [ComImport, Guid("0AADFD83-E3A5-42AC-AB60-F4610C0047AD"), TypeLibType(TypeLibTypeFlags.FCanCreate), ClassInterface(ClassInterfaceType.None), ComSourceInterfaces("TorteNix.ITrueFalseEvents\0\0")]
    public partial class TrueFalseClass : ITrueFalse, TrueFalse, ITrueFalseEvents_Event
    {
        [MethodImpl(MethodImplOptions.InternalCall), SpecialName]
        [DispId(201)]
        public extern virtual void let_BaseConnection([In, MarshalAs(UnmanagedType.Interface)] BaseConnection Value);
        /// <summary>
        /// Start is 206 here, but 202 in SignInClass. Each class follows its own interface, so
        /// copying ids between classes would route calls to the wrong member.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(206)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public extern virtual string Start();
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(207)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public extern virtual string Stop();
    }
    [ComImport, TypeLibType(TypeLibTypeFlags.FCanCreate), ClassInterface(ClassInterfaceType.None), ComSourceInterfaces("TorteNix.IVoteEvents\0\0"), Guid("DEE80918-7179-40B1-99D9-F6FE6882FD59")]
    public partial class VoteClass : IVote, Vote, IVoteEvents_Event
    {
        [MethodImpl(MethodImplOptions.InternalCall), SpecialName]
        [DispId(201)]
        public extern virtual void let_BaseConnection([In, MarshalAs(UnmanagedType.Interface)] BaseConnection Value);
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(206)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public extern virtual string Start();
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(207)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public extern virtual string Stop();
        /// <summary>
        /// All six tallies are plain ints; PassStatus is passed as given and not derived from Yes,
        /// No or Abs here.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(208)]
        public extern virtual void ShowResult([In] int KeyID, [In] int PassStatus, [In] int NoKey, [In] int Yes, [In] int No, [In] int Abs);
    }
    [ComImport, ClassInterface(ClassInterfaceType.None), ComSourceInterfaces("TorteNix.IWordStockEvents\0\0"), Guid("049FAA79-4037-400D-83BA-AB92E80D92B0"), TypeLibType(TypeLibTypeFlags.FCanCreate)]
    public partial class WordStockClass : IWordStock, WordStock, IWordStockEvents_Event
    {
        [MethodImpl(MethodImplOptions.InternalCall), SpecialName]
        [DispId(201)]
        public extern virtual void let_BaseConnection([In, MarshalAs(UnmanagedType.Interface)] BaseConnection Value);
        /// <summary>
        /// KeyIDs and Words arrive as whole strings, so any list format inside them is parsed by
        /// the COM object, not by managed code.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(202)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public extern virtual string StartDownload([In, MarshalAs(UnmanagedType.BStr)] string KeypadMode, [In, MarshalAs(UnmanagedType.BStr)] string KeyIDs, [In, MarshalAs(UnmanagedType.BStr)] string Words);
        /// <summary>
        /// Unlike the Stop methods of the other classes, StopDownload returns nothing, so no status
        /// string is available to the caller.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(203)]
        public extern virtual void StopDownload();
    }
}
