/*
 * Declares the managed class through which the native component is created and called:
 * constructing it makes the runtime instantiate the COM object by its Guid, and every member
 * forwards to that object. The handle from rf21x_CreateDevice feeds the device calls. The buffer
 * from rf21x_CreateMessageBuffer feeds rf21x_GetMessage, whose written-back pointer feeds the
 * readers.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace rf21xAPILib
{
    /// <summary>
    /// Creatable COM class bound by this Guid. ComSourceInterfaces names _Irf21xAPISimpleEvents as
    /// the event source, so callers subscribe through _Irf21xAPISimpleEvents_Event. The double null
    /// ends the interface list.
    /// </summary>
    [TypeLibType(TypeLibTypeFlags.FCanCreate), ClassInterface(ClassInterfaceType.None), ComSourceInterfaces("rf21xAPILib._Irf21xAPISimpleEvents\0\0"), Guid("C3844C0A-694E-4E06-AD07-253F688859E8")]
    [ComImport() ]
    public class rf21xAPISimpleClass : Irf21xAPISimple, rf21xAPISimple, _Irf21xAPISimpleEvents_Event
    {
        /// <summary>
        /// Each extern member is carried out by the runtime calling the native object, with no
        /// managed body. DispIds here must equal those in Irf21xAPISimple.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(4)]
        public virtual extern IntPtr rf21x_CreateDevice([In] int deviceType);
        /// <summary>
        /// Takes the same IntPtr that rf21x_CreateDevice returned. The runtime passes it through as
        /// a raw value, so managed code checks neither IntPtr.Zero nor a stale handle.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(5)]
        public virtual extern void rf21x_DestoryDevice([In] IntPtr devicePointer);
        /// <summary>
        /// buffer goes in and out by ref as a BStr, so the runtime converts the string to a native
        /// BSTR and reads back a new string. The marshaler does not tie maxLength to buffer's
        /// actual length.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(6)]
        public virtual extern int rf21x_GetHidSerialNumber([In] int index, [In, Out, MarshalAs(UnmanagedType.BStr)] ref string buffer, [In] int maxLength);
        /// <summary>
        /// port is converted to a BStr for the call, while minID and maxID pass through unchanged
        /// as plain ints.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(7)]
        public virtual extern int rf21x_Open([In] IntPtr devicePointer, [In, MarshalAs(UnmanagedType.BStr)] string port, [In] int minID, [In] int maxID);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(8)]
        public virtual extern int rf21x_Close([In] IntPtr devicePointer);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(9)]
        public virtual extern int rf21x_StartQuiz([In] IntPtr devicePointer, [In] int type, [In] int param1, [In] int param2);
        /// <summary>
        /// buffer is a raw pointer, so managed code does no copying or pinning for it, and the
        /// caller supplies and owns that memory.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(10)]
        public virtual extern int rf21x_StartQuizDirectly([In] IntPtr devicePointer, [In] int type, [In] IntPtr buffer);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(11)]
        public virtual extern int rf21x_StopQuiz([In] IntPtr devicePointer);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(12)]
        public virtual extern int rf21x_SetKeypadId([In] IntPtr devicePointer, [In] int ID);
        /// <summary>
        /// Unlike rf21x_Open, this call takes both the device handle and a port string.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(13)]
        public virtual extern bool rf21x_ReadDeviceSerialNumber([In] IntPtr devicePointer, [In, MarshalAs(UnmanagedType.BStr)] string port, [In, Out, MarshalAs(UnmanagedType.BStr)] ref string deviceSerialNumber, [In] int length, [In] int isDefault);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(14)]
        public virtual extern bool rf21x_WriteDeviceSerialNumber([In] IntPtr devicePointer, [In, MarshalAs(UnmanagedType.BStr)] string port, [In, MarshalAs(UnmanagedType.BStr)] string deviceSerialNumber);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(15)]
        public virtual extern IntPtr rf21x_CreateMessageBuffer();
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x10)]
        public virtual extern void rf21x_DestoryMessageBuffer([In] IntPtr messagePointer);
        /// <summary>
        /// messagePointer is passed by ref, so its value after the call may differ from the buffer
        /// passed in. Keep the returned value for the Get* readers and for release.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x11)]
        public virtual extern int rf21x_GetMessage([In] IntPtr devicePointer, [In, Out] ref IntPtr messagePointer);
        /// <summary>
        /// Although marked In and Out, this parameter is passed by value, so these readers can
        /// never change the caller's IntPtr variable. Only rf21x_GetMessage can replace it.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x12)]
        public virtual extern int rf21x_GetMessageType([In, Out] IntPtr messagePointer);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x13)]
        public virtual extern int rf21x_GetQuizType([In, Out] IntPtr messagePointer);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(20)]
        public virtual extern int rf21x_GetKeypadId([In, Out] IntPtr messagePointer);
        /// <summary>
        /// The result is an untyped pointer, so managed code has to read it through Marshal or
        /// unsafe code.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x15)]
        public virtual extern IntPtr rf21x_GetData([In] IntPtr messagePointer);
        /// <summary>
        /// length is by ref with In and Out, so the value the native side writes is copied back to
        /// the caller's variable.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x16)]
        public virtual extern void rf21x_GetRawData([In] IntPtr messagePointer, [In, MarshalAs(UnmanagedType.BStr)] ref string buffer, [In, Out] ref int length);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x17)]
        public virtual extern bool rf21x_ResetDeviceSerialNumber([In] IntPtr devicePointer, [In, MarshalAs(UnmanagedType.BStr)] string port);
        /// <summary>
        /// Takes the device handle rather than a message pointer, unlike rf21x_DestoryMessageBuffer
        /// and the readers.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x18)]
        public virtual extern int rf21x_ClearMessageBuffer([In] IntPtr devicePointer);
    }
}
