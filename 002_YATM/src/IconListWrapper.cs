using System;
using System.Runtime.InteropServices;
using System.Collections.Generic;
namespace YATM
{
    public class IconListWrapper :IDisposable
    {
        private const int LVM_FIRST = 0x1000;                      // List messages
        private const int LVM_SETIMAGELIST = (LVM_FIRST + 3);

        // Image list types used on LVSIL_SMALL:
        private const int LVSIL_NORMAL = 0;
        private const int LVSIL_SMALL = 1;
        private const int LVSIL_STATE = 2;

        private IntPtr handle = IntPtr.Zero;
        private bool isSystemList = false;

        public IconListWrapper(bool usaSystemList)
        {
            this.isSystemList = usaSystemList;
            if (usaSystemList)
            {   
                // The system list belongs to the shell and is shared, so this wrapper never adds
                // to, clears or destroys it.
                handle = getSysImageListHandle();
            }
            else
                handle = ImageList_Create(16,
                                         16,
                                         ILC_COLOR.ILC_COLOR | ILC_COLOR.ILC_MASK,
                                         0,
                                         10);
        }

        private IntPtr getSysImageListHandle()
        {
            SHFILEINFO sfi = new SHFILEINFO();

            // The buffer is padded past the managed struct size so the shell has room to write its
            // strings. With SHGFI_USEFILEATTRIBUTES the shell works from the extension alone, so
            // ".txt" need not exist on disk.
            int nStructSize = Marshal.SizeOf(sfi) + 520 + 160;
            IntPtr psfi = Memory.AllocHLocal(nStructSize);
            uint result = SHGetFileInfo(
                    ".txt",
                    0,
                    psfi,
                    (uint)nStructSize,
                    (uint)(
                        SHGetFileInfoConstants.SHGFI_USEFILEATTRIBUTES |
                        SHGetFileInfoConstants.SHGFI_SMALLICON |
                        SHGetFileInfoConstants.SHGFI_SYSICONINDEX));

            // Only the return value is used here: with SHGFI_SYSICONINDEX it is the system image
            // list handle, so the buffer can be freed unread.
            Memory.FreeHLocal(psfi);

            return new IntPtr(result);
        }

        /// <summary>
        /// Returns true if is this the system image list.
        /// </summary>
        public bool IsSystemList
        {
            get { return isSystemList; }
        }

        /// <summary>
        /// Returns the native HIMAGLIST
        /// </summary>
        public IntPtr Himl
        {
            get { return handle; }
        }

        /// <summary>
        /// Adds Icon to the handle image list and returns the image index.
        /// -1 if failed
        /// </summary>
        public int AddIcon(IntPtr hicon)
        {
            int imgIndx = -1;

            // hicon stays owned by the caller and is never destroyed here.
            if (hicon == IntPtr.Zero || isSystemList)
                return imgIndx;
            
            ICONINFO icInfo = new ICONINFO();
            try
            {
                // GetIconInfo hands back new bitmaps that the caller owns. ImageList_Add keeps its
                // own copy, so both are deleted right after to avoid leaking GDI objects.
                if (GetIconInfo(hicon, ref icInfo))
                {
                    imgIndx = ImageList_Add(handle, icInfo.hbmColor, icInfo.hbmMask);

                    DeleteObject(icInfo.hbmColor);
                    DeleteObject(icInfo.hbmMask);
                }


            }
            catch (Exception)
            {
            }

            return imgIndx;
        }

        /// <summary>
        /// Adds Icon from the file specified to the handle image list and returns the image index.
        /// -1 if failed to add image
        /// </summary>
        public int AddIcon(string pathname)
        {
            int imgIndx = -1;
            if (pathname == null || pathname.Length <= 0)
                return imgIndx;

            try
            {
                // Any exception below is swallowed, so callers only ever see -1 on failure.
                if (!isSystemList)
                {
                    IntPtr hImg = IntPtr.Zero;
                    // Only one icon, the first in the file, is requested at small size; passing 0
                    // for the large array skips the large icon.
                    hImg = ExtractIconEx(pathname, 0, 0, ref hImg, 1);

                    if (hImg != IntPtr.Zero)
                    {
                        imgIndx = AddIcon(hImg);

                        // The list holds its own copy, so the extracted icon is destroyed once
                        // added.
                        DestroyIcon(hImg);
                    }
                }
                else
                {
                    // For the system list nothing is added: the shell's index for this file type
                    // is returned as is.
                    SHFILEINFO shfileInfo = new SHFILEINFO();
                    int nStructSize = Marshal.SizeOf(shfileInfo) + 520 + 160;// MAX_PATH * 2 bytes in size

                    IntPtr ptrSHFILEINFO = Memory.AllocHLocal(nStructSize);
                    SHGetFileInfo(pathname,
                                0,
                                ptrSHFILEINFO,
                                (uint)nStructSize,
                                (uint)(
                                    SHGetFileInfoConstants.SHGFI_USEFILEATTRIBUTES |
                                    SHGetFileInfoConstants.SHGFI_SMALLICON |
                                    SHGetFileInfoConstants.SHGFI_SYSICONINDEX));
                    // The struct must be copied out before the buffer is freed on the next line.
                    shfileInfo = (SHFILEINFO)Marshal.PtrToStructure(ptrSHFILEINFO, typeof(SHFILEINFO));
                    Memory.FreeHLocal(ptrSHFILEINFO);
                    
                    return shfileInfo.iIcon;
                }
            }
            catch (Exception)
            {
               
            }

            return imgIndx;
        }

        
        /// <summary>
        /// Clears out the image list if it isnt the system image list. Otherwise, you do not clear the system image list!
        /// </summary>
        public bool Clear()
        {
            bool ret = false;
            
            // Clearing the shared shell list would strip icons from every user of it, so this
            // returns false instead.
            if (isSystemList)
                return ret;

            try
            {
                ret = ImageList_RemoveAll(handle);
            }
            catch (Exception)
            {
            }
            return ret;
        }

        /// <summary>
        /// Links this    ImageList with a ListView
        /// </summary>
        public void SetListViewImageList(IntPtr listViewHandle)
        {
            // LVSIL_SMALL makes the list view use this list for its small icons. The list view
            // only stores the handle, so this wrapper must outlive its use there, since Dispose
            // destroys a private list.
            IntPtr wParam = new IntPtr(LVSIL_SMALL);
            SendMessage(listViewHandle, LVM_SETIMAGELIST, wParam, this.handle);
        }

        #region Disposing
        
        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        protected virtual void Dispose(bool disposing)
        {
            if (!disposed)
            {
                // The flag is set first so repeated Dispose calls are no-ops.
                disposed = true;

                // Clean up unmanaged resources here.
                if (handle != IntPtr.Zero && !isSystemList)
                {
                    ImageList_Destroy(handle);
                    handle = IntPtr.Zero;
                }
            }
        }
        private bool disposed = false;

        #endregion

        #region DLL imports

        enum ILC_COLOR : uint
        {
            ILC_MASK = 0x00000001,
            ILC_COLOR = 0x00000000,
            ILC_COLORDDB = 0x000000FE,
            ILC_COLOR4 = 0x00000004,
            ILC_COLOR8 = 0x00000008,
            ILC_COLOR16 = 0x00000010,
            ILC_COLOR24 = 0x00000018,
            ILC_COLOR32 = 0x00000020,
            ILC_MIRROR = 0x00002000, //  Mirror the icons contained, if the process is running on a system with locale Hebrew or Arabic
        }

        struct ICONINFO
        {
            /// <summary>
            /// BOOL in the native struct; the default marshaling of bool as 4 bytes keeps the later
            /// fields aligned.
            /// </summary>
            public bool fIcon;         // Specifies whether this structure defines an icon or a cursor. A value of TRUE specifies
            public Int32 xHotspot;     // Specifies the x-coordinate of a cursor's hot spot. If this structure defines an icon, the hot
            public Int32 yHotspot;     // Specifies the y-coordinate of the cursor's hot spot. If this structure defines an icon, the hot
            public IntPtr hbmMask;     // (HBITMAP) Specifies the icon bitmask bitmap. If this structure defines a black and white icon,
            public IntPtr hbmColor;    // (HBITMAP) Specifies the icon color bitmap. This member can be optional if this structure defines a
        };

        [Flags]
        enum SHGetFileInfoConstants : uint
        {
            SHGFI_ICON = 0x000000100,     // get icon
            SHGFI_DISPLAYNAME = 0x000000200,     // get display name
            SHGFI_TYPENAME = 0x000000400,     // get type name
            SHGFI_ATTRIBUTES = 0x000000800,     // get attributes
            SHGFI_ICONLOCATION = 0x000001000,     // get icon location
            SHGFI_EXETYPE = 0x000002000,     // return exe type
            SHGFI_SYSICONINDEX = 0x000004000,     // get system icon index
            SHGFI_LINKOVERLAY = 0x000008000,     // put a link overlay on icon
            SHGFI_SELECTED = 0x000010000,     // show icon in selected state
            SHGFI_ATTR_SPECIFIED = 0x000020000,     // get only specified attributes
            /// <summary>
            /// This flag is zero, meaning "not SHGFI_SMALLICON"; testing a value for it with &amp;
            /// always yields 0.
            /// </summary>
            SHGFI_LARGEICON = 0x000000000,     // get large icon
            SHGFI_SMALLICON = 0x000000001,     // get small icon
            SHGFI_OPENICON = 0x000000002,     // get open icon
            SHGFI_SHELLICONSIZE = 0x000000004,     // get shell size icon
            SHGFI_USEFILEATTRIBUTES = 0x000000010,     // use passed dwFileAttribute
            SHGFI_ADDOVERLAYS = 0x000000020,     // apply the appropriate overlays
            SHGFI_OVERLAYINDEX = 0x000000040,     // Get the index of the overlay
        }

        [Flags]
        enum FileAttr : uint
        {
            FILE_ATTRIBUTE_READONLY = 0x00000001,
            FILE_ATTRIBUTE_HIDDEN = 0x00000002,
            FILE_ATTRIBUTE_SYSTEM = 0x00000004,
            FILE_ATTRIBUTE_DIRECTORY = 0x00000010,
            FILE_ATTRIBUTE_ARCHIVE = 0x00000020,
            FILE_ATTRIBUTE_INROM = 0x00000040,
            /// <summary>
            /// On Windows CE some bits carry two names; these pairs share a value, so a flag test
            /// cannot tell them apart.
            /// </summary>
            FILE_ATTRIBUTE_ENCRYPTED = 0x00000040,
            FILE_ATTRIBUTE_NORMAL = 0x00000080,
            FILE_ATTRIBUTE_TEMPORARY = 0x00000100,
            FILE_ATTRIBUTE_SPARSE_FILE = 0x00000200,
            FILE_ATTRIBUTE_REPARSE_POINT = 0x00000400,
            FILE_ATTRIBUTE_COMPRESSED = 0x00000800,
            FILE_ATTRIBUTE_OFFLINE = 0x00001000,
            FILE_ATTRIBUTE_ROMSTATICREF = 0x00001000,
            FILE_ATTRIBUTE_NOT_CONTENT_INDEXED = 0x00002000,
            FILE_ATTRIBUTE_ROMMODULE = 0x00002000,
        }

        [DllImport("coredll.dll")]
        static extern IntPtr ImageList_Create(
                      int cx,
                      int cy,
                      ILC_COLOR flags,
                      int cInitial,
                      int cGrow
                  );

        [DllImport("coredll.dll")]
        static extern int ImageList_Add(IntPtr himl, IntPtr hbmImage, IntPtr hbmMask);

        [DllImport("coredll.dll")]
        static extern bool GetIconInfo(IntPtr hIcon, ref ICONINFO piconinfo);

        [DllImport("coredll.dll")]
        static extern IntPtr ExtractIconEx(string lpszFile, int nIconIndex, uint phiconLarge, ref IntPtr phiconSmall, uint nIcons);

        [DllImport("coredll.dll")]
        static extern bool DeleteObject(IntPtr hObject);

        [DllImport("coredll.dll")]
        static extern bool DestroyIcon(IntPtr hIcon);

        [DllImport("coredll.dll", CharSet = CharSet.Auto)]
        static extern IntPtr SendMessage(IntPtr hWnd, int wMsg, IntPtr wParam, IntPtr lParam);

        [DllImport("coredll.dll")]
        static extern bool ImageList_RemoveAll(IntPtr himl);

        [DllImport("coredll.dll")]
        static extern bool ImageList_Destroy(IntPtr himl);

        [DllImport("coredll.dll")]
        static extern uint SHGetFileInfo(
                                        string pszPath,
                                        uint dwFileAttributes,
                                        IntPtr psfi,
                                        uint cbFileInfo,
                                        uint uFlags
                                        );

        #endregion
    }
}
