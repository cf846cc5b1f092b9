/*
 * Predefined registry root handle values, passed as the parent key when opening subkeys.
 */
namespace YATM.Win32 {
    internal enum RootKeys : uint {
        ClassesRoot = 0x80000000,
        CurrentUser = 0x80000001,
        LocalMachine = 0x80000002,
        Users = 0x80000003
    }
}
