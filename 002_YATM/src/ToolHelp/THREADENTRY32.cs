namespace YATM.ToolHelp {
    /// <summary>
    /// Marshalled by position; dwSize must hold the size of the struct before the call.
    /// </summary>
    internal struct THREADENTRY32 {
        public uint dwSize;
        public uint cntUsage;
        public uint th32ThreadID;
        public uint th32OwnerProcessID;
        public int tpBasePri;
        public int tpDeltaPri;
        public uint dwFlags;
        public uint th32AccessKey;
        public uint th32CurrentProcessID;
    }
}
