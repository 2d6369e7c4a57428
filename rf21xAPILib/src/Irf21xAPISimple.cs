/*
 * Declares a dual COM interface that passes native handles as IntPtr. Device methods take a
 * devicePointer of the kind rf21x_CreateDevice returns. Message readers take a messagePointer of
 * the kind rf21x_CreateMessageBuffer returns, filled through rf21x_GetMessage. Each handle kind
 * has a matching destroy method.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace rf21xAPILib
{
    [TypeLibType(TypeLibTypeFlags.FDispatchable | TypeLibTypeFlags.FNonExtensible | TypeLibTypeFlags.FDual), Guid("C249CEB9-020A-4D9A-879F-36D5923D8CF3"), ComImport()]
    public interface Irf21xAPISimple
    {
        /// <summary>
        /// Returns the handle that the methods below take as devicePointer, and that
        /// rf21x_DestoryDevice takes to release it.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(4)]
        IntPtr rf21x_CreateDevice([In] int deviceType);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(5)]
        void rf21x_DestoryDevice([In] IntPtr devicePointer);
        /// <summary>
        /// In, Out with BStr lets the callee replace buffer's contents and marshals the new string
        /// back to the caller. maxLength travels separately as a plain int.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(6)]
        int rf21x_GetHidSerialNumber([In] int index, [In, Out, MarshalAs(UnmanagedType.BStr)] ref string buffer, [In] int maxLength);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(7)]
        int rf21x_Open([In] IntPtr devicePointer, [In, MarshalAs(UnmanagedType.BStr)] string port, [In] int minID, [In] int maxID);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(8)]
        int rf21x_Close([In] IntPtr devicePointer);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(9)]
        int rf21x_StartQuiz([In] IntPtr devicePointer, [In] int type, [In] int param1, [In] int param2);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(10)]
        int rf21x_StartQuizDirectly([In] IntPtr devicePointer, [In] int type, [In] IntPtr buffer);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(11)]
        int rf21x_StopQuiz([In] IntPtr devicePointer);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(12)]
        int rf21x_SetKeypadId([In] IntPtr devicePointer, [In] int ID);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(13)]
        bool rf21x_ReadDeviceSerialNumber([In] IntPtr devicePointer, [In, MarshalAs(UnmanagedType.BStr)] string port, [In, Out, MarshalAs(UnmanagedType.BStr)] ref string deviceSerialNumber, [In] int length, [In] int isDefault);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(14)]
        bool rf21x_WriteDeviceSerialNumber([In] IntPtr devicePointer, [In, MarshalAs(UnmanagedType.BStr)] string port, [In, MarshalAs(UnmanagedType.BStr)] string deviceSerialNumber);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(15)]
        IntPtr rf21x_CreateMessageBuffer();
        /// <summary>
        /// 0x10 to 0x18 are 16 to 24, which continue the decimal ids 4 to 15. DispId 20 below
        /// equals 0x14, so the sequence has no gap.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x10)]
        void rf21x_DestoryMessageBuffer([In] IntPtr messagePointer);
        /// <summary>
        /// messagePointer is passed by ref, so the callee can hand back a different pointer; later
        /// reads should use the value it holds after the call.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x11)]
        int rf21x_GetMessage([In] IntPtr devicePointer, [In, Out] ref IntPtr messagePointer);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x12)]
        int rf21x_GetMessageType([In, Out] IntPtr messagePointer);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x13)]
        int rf21x_GetQuizType([In, Out] IntPtr messagePointer);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(20)]
        int rf21x_GetKeypadId([In, Out] IntPtr messagePointer);
        /// <summary>
        /// The returned IntPtr points to unmanaged memory that the caller must read through
        /// marshaling, and this interface does not describe its layout.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x15)]
        IntPtr rf21x_GetData([In] IntPtr messagePointer);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x16)]
        void rf21x_GetRawData([In] IntPtr messagePointer, [In, MarshalAs(UnmanagedType.BStr)] ref string buffer, [In, Out] ref int length);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x17)]
        bool rf21x_ResetDeviceSerialNumber([In] IntPtr devicePointer, [In, MarshalAs(UnmanagedType.BStr)] string port);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x18)]
        int rf21x_ClearMessageBuffer([In] IntPtr devicePointer);
    }
}
