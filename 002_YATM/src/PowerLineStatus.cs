/*
 * Mains power states, byte-sized to match the ACLineStatus field; 255 means unknown.
 */
namespace YATM {
    public enum PowerLineStatus : byte {
        Offline = 0,
        Online = 1,
        BackupPower = 2,
        Unknown = 255        
    }
}
