using System;

namespace BeldaTia
{
    public partial class RecycleBin
    {
        /// <summary>
        /// dwFlags of SHEmptyRecycleBin (a DWORD).
        /// </summary>
        [Flags]
        private enum RecycleFlags : uint
        {
        }

        /// <summary>
        /// wFunc of SHFILEOPSTRUCT (a UINT).
        /// </summary>
        private enum FileFuncFlags : uint
        {
            FO_DELETE = 0x3
        }

        /// <summary>
        /// fFlags of SHFILEOPSTRUCT (a WORD).
        /// </summary>
        [Flags]
        private enum FILEOP_FLAGS : ushort
        {
            FOF_SILENT = 0x4,
            FOF_NOCONFIRMATION = 0x10,
            FOF_ALLOWUNDO = 0x40,
            FOF_NOCONFIRMMKDIR = 0x200,
            FOF_NOERRORUI = 0x400
        }
    }
}
