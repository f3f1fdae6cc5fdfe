/*
 * Declares Win32 calls for window messaging, foreground activation and file handles, and uses them
 * to test whether a file is in use. The test opens the file through _lopen and treats the -1 error
 * handle as busy; otherwise it closes the handle again.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace Earth {
    /// <summary> 常用API函数 </summary>
    public static class API {
        public const int OF_READWRITE = 2;

        public const int OF_SHARE_DENY_NONE = 64;

        /// <summary>
        /// Set to -1 in the static constructor and compared with what _lopen returns.
        /// </summary>
        public static readonly IntPtr HFILE_ERROR;

        [DllImport("user32.dll", EntryPoint = "SendMessageA")]
        public static extern int SendMessage(IntPtr hwnd, int wMsg, IntPtr wParam, IntPtr lParam);
        [DllImport("user32", EntryPoint = "SetForegroundWindow", CharSet = CharSet.Ansi, ExactSpelling = true, SetLastError = true)]
        public static extern long SetForegroundWindow(int hwnd);

        [DllImport("kernel32.dll", EntryPoint = "_lopen")]
        public static extern IntPtr _lopen(string lpPathName, int iReadWrite);

        /// <summary> 关闭一个内核对象。其中包括文件、文件映射、进程、线程、安全和同步对象等 </summary>
        [DllImport("kernel32.dll", EntryPoint = "CloseHandle")]
        public static extern bool CloseHandle(IntPtr hObject);
        /// <summary> 判断文件是否被占有 </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static bool FileOccupy(string filename) {
            // 2 + 0x40 equals OF_READWRITE plus OF_SHARE_DENY_NONE, so any failed open returns
            // true, a missing file included.
            IntPtr vHandle = API._lopen(filename, 2 + 0x40);
            // Both sides are reduced to 32 bits, so a 64-bit -1 handle still matches.
            if (unchecked((int)vHandle.ToInt64()) == HFILE_ERROR.ToInt32()) {
                return true;
            }
            // Closing the handle keeps the check itself from holding the file open.
            CloseHandle(vHandle);
            return false;
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        static API() {
            HFILE_ERROR = new IntPtr(-1);
        }
    }
}
