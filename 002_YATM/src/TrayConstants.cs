/*
 * Tray call codes: NIM values pick the Shell_NotifyIcon action, NIF bits mark valid fields.
 */
namespace YATM {
    using System;

    

    [Flags]
    internal enum TrayConstants : uint {
        /// <summary>
        /// NIM values are actions, not flags, and share numbers with NIF bits, so never combine
        /// them.
        /// </summary>
        NIM_ADD = 0x00000000,
        NIM_MODIFY = 0x00000001,
        NIM_DELETE = 0x00000002,
        NIF_ICON = 2,
        NIF_MESSAGE = 1,
        NIF_TIP = 4,
        /// <summary>
        /// 2 | 1 | 4 gives 7, marking icon, message and tip valid.
        /// </summary>
        NIF_ALL = NIF_ICON | NIF_MESSAGE | NIF_TIP        
    }
}
