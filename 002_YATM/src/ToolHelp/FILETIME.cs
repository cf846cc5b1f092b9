/*
 * File time as one 64-bit count of 100-nanosecond intervals, both halves combined.
 */
namespace YATM.ToolHelp {
    public struct FILETIME {
        public ulong t;

    }
}
