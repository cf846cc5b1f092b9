namespace YATM {
    public enum PowerLineStatus : byte {
        // Fields
        Offline = 0,
        /// <summary>
        /// Byte-sized enum; 255 marks an unknown line state, not a flag.
        /// </summary>
        Online = 1,
        BackupPower = 2,
        Unknown = 255        
    }
}
