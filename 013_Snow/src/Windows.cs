/*
 * Win32 functions declared through P/Invoke: loading libraries and looking up exports, choosing
 * and setting a pixel format and swapping buffers on a device context, reading key and cursor
 * state, controlling the input method context, posting or sending window messages, and drawing
 * lines with a chosen raster operation on a device context taken from GetDC.
 */
using System;
using System.Runtime.InteropServices;
using System.Drawing;

namespace Snow
{
    internal static class Windows
    {

        /// <summary>
        /// Returns a module handle, or IntPtr.Zero on failure; GetProcAddress takes that handle to
        /// find an exported function.
        /// </summary>
        [DllImport("Kernel32", EntryPoint = "LoadLibrary")]

        public static extern IntPtr LoadLibrary(string funcname);
        [DllImport("GDI32", EntryPoint = "ChoosePixelFormat")]
        public static extern int ChoosePixelFormat(IntPtr dc, [In] IntPtr pfd);

        /// <summary>
        /// 复制像素缓冲区到二层缓冲区
        /// </summary>
        /// <param name="dc"></param>
        [DllImport("GDI32", EntryPoint = "SwapBuffers")]
        public static extern void SwapBuffers(IntPtr dc);

        /// <summary>
        /// 设置图象绘制模式
        /// GLRC要选择这种模式
        /// </summary>
        /// <param name="dc"></param>
        /// <param name="format"></param>
        /// <param name="pfd"></param>
        /// <returns></returns>
        [DllImport("GDI32", EntryPoint = "SetPixelFormat")]
        public static extern bool SetPixelFormat(IntPtr dc, int format, [In, MarshalAs(UnmanagedType.LPStruct)] PixelFormatDescriptor pfd);

        [DllImport("Kernel32", EntryPoint = "GetLastError")]
        public static extern int GetLastError();

        [DllImport("Kernel32", EntryPoint = "GetProcAddress")]
        public static extern IntPtr GetProcAddress(IntPtr handle, string funcname);

        /// <summary>
        /// The most significant bit is set while the key is down, so a negative result means the
        /// key is pressed.
        /// </summary>
        [DllImport("User32", EntryPoint = "GetAsyncKeyState")]
        internal static extern short GetAsyncKeyState(int vKey);

        [DllImport("user32.dll")]
        public static extern int MapVirtualKey(uint Ucode, uint uMapType);

        [DllImport("Imm32.dll")]
        internal static extern IntPtr ImmGetContext(IntPtr hWnd);
        [DllImport("Imm32.dll")]
        internal static extern IntPtr ImmAssociateContext(IntPtr hWnd, IntPtr hIMC);
        [DllImport("Imm32.dll")]
        internal static extern int ImmSetStatusWindowPos(IntPtr hIMC, ref Point pt);

        /// <summary>
        /// PostMessage queues the message and returns at once, while SendMessage waits until the
        /// window procedure has handled it.
        /// </summary>
        [DllImport("User32.dll")]
        internal static extern int PostMessage(IntPtr hWnd, int Msg, int wParam, int lParam);
        [DllImport("User32.dll")]
        internal static extern IntPtr SendMessage(int hWnd, int msg, IntPtr wParam, IntPtr lParam);

        [DllImport("user32.dll", CharSet = CharSet.Auto)]
        internal static extern bool GetCursorPos(out Point pt);

        [DllImport("user32.dll")]
        internal static extern int SetCursorPos(int x, int y);


        [DllImport("GDI32.dll", EntryPoint = "MoveToEx")]
        internal static extern int MoveTo(IntPtr hWnd, int x, int y, int lpPoint);

        [DllImport("GDI32.dll")]
        internal static extern int LineTo(IntPtr hWnd, int x, int y);


        /// <summary>
        /// Returns the previous drawing mode, which can be passed back to restore it after drawing.
        /// </summary>
        [DllImport("GDI32.DLL")]
        internal static extern IntPtr SetROP2(IntPtr hdc, int nDrawMode);

        /// <summary>
        /// Each DC obtained here is to be handed back through ReleaseDC.
        /// </summary>
        [DllImport("User32.dll")]
        internal static extern IntPtr GetDC(IntPtr hWnd);

        [DllImport("User32.DLL")]
        internal static extern IntPtr ReleaseDC(IntPtr hwnd, IntPtr hdc);

    }
}
