/*
 * Receives file details from SHGetFileInfo: icon handle, image-list index and attributes.
 */
namespace YATM {
    using System;

    public struct SHFILEINFO {
        public IntPtr hIcon;
        public int iIcon;
        public uint dwAttributes;
    }
}
