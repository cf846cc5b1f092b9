/*
 * Window show states whose values match the Win32 ShowWindow codes 0 to 3.
 */
namespace YATM {
    using System.Diagnostics;

    public enum ProcessWindowStyle : int
    {
        Hidden = 0, 
        Maximized = 3,
        Minimized = 2,
        Normal = 1,
    }
}
