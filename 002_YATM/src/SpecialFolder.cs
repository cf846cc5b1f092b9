/*
 * CSIDL numbers naming shell folders; the value, not the name, is passed to shell path lookups.
 */
namespace YATM {
    internal enum SpecialFolder : int {
        Programs = 2,
        Personal = 5,
        Favorites = 6,
        Startup = 7,
        Recent = 8,
        StartMenu = 11,
        DesktopDirectory = 16,
        Fonts = 20,
        ApplicationData = 26,
        Windows = 36,
        ProgramFiles = 38,        
    }
}
