/*
 * Tray icon record for Shell_NotifyIcon, filled before each add, modify or delete call.
 */
namespace YATM {
    using System;

    public struct NOTIFYICONDATA {
        /// <summary>
        /// Must hold the structure's byte size.
        /// </summary>
        public int cbSize;
        public IntPtr hWnd;
        public uint uID;
        /// <summary>
        /// Bits from TrayConstants NIF values choose which fields the shell reads.
        /// </summary>
        public uint uFlags;
        public int uCallbackMessage;
        public IntPtr hIcon;
    }
}
