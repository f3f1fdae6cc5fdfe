using System;
using System.Runtime.InteropServices;

namespace Grand
{
    public static class API
    {
        #region 解除占用
        /// <summary>
        /// Provides access to function required to delete handle. This method is used internally
        /// and is not required to be called separately.
        /// </summary>
        /// <param name="hObject">Pointer to an object to delete.</param>
        /// <returns>True if successful; otherwise false.</returns>
        [DllImport("kernel32.dll")]
        public static extern bool CloseHandle(IntPtr hObject);
        /// <summary>
        /// Values for the flags argument of _lopen: open for read/write without denying sharing to
        /// other processes.
        /// </summary>
        public const int OF_READWRITE = 2;
        public const int OF_SHARE_DENY_NONE = 0x40;
        public static readonly IntPtr HFILE_ERROR = new IntPtr(-1);

        [DllImport("kernel32.dll",EntryPoint="_lopen")]
        public static extern IntPtr _lopen(string lpPathName, int iReadWrite);

        /// <summary>
        /// Returns true whenever the open fails. A missing file or no access is reported the same
        /// way as a file in use. On success the handle is closed at once, so the check leaves no
        /// lock behind.
        /// </summary>
        public static bool FileOccupy(string filename)
        {
            IntPtr vHandle = API._lopen(filename, OF_READWRITE | OF_SHARE_DENY_NONE);
            if (unchecked((int)vHandle.ToInt64()) == HFILE_ERROR.ToInt32())
            {
                return true;
            }
            CloseHandle(vHandle);
            return false;
        }
        #endregion

        [DllImport("User32.dll", EntryPoint = "SendMessageA")]
        public static extern int SendMessage(IntPtr hwnd, int wMsg, IntPtr wParam, IntPtr lParam);

        [DllImport("user32", EntryPoint = "SetForegroundWindow", ExactSpelling = true, CharSet = CharSet.Ansi, SetLastError = true)]
        public static extern long SetForegroundWindow(int hwnd);

        [DllImport("User32.dll")]        
        public static extern IntPtr GetDC(IntPtr hWnd);

        [DllImport("User32.dll")]
        public static extern bool ReleaseDC(IntPtr hWnd,IntPtr hDC);
    }
}
