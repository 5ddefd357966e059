/*
 * Walks the entries of one folder that match a mask, exposing each as a FoundFileData built from a
 * WIN32_FIND_DATA. The first MoveNext splits the mask at its last slash or backslash into a folder
 * and a pattern, then opens a DirectoryInfo enumeration, so nothing touches the disk before that
 * call. Each managed entry is copied into the Win32-shaped struct, with times turned into FILETIME
 * pairs and the size split into two 32-bit halves. Reset and Dispose both drop the inner
 * enumerator, so the next MoveNext starts again from the mask.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Runtime.InteropServices;

namespace BeldaTia
{
    /// <summary>
    ///     Walks the entries of the folder named by a mask such as "C:\Dossier\*.*".
    /// </summary>
    internal class FilesFinderEnumerator : IEnumerator<FoundFileData>
    {
        private readonly string fileMask;
        private IEnumerator<FileSystemInfo> entries;
        private FoundFileData current;

        public FilesFinderEnumerator(string fileMask)
        {
            this.fileMask = fileMask;
        }

        public FoundFileData Current
        {
            get { return current; }
        }

        object IEnumerator.Current
        {
            get { return current; }
        }

        public bool MoveNext()
        {
            if (entries == null)
            {
                // Example: "C:\Dossier\*.txt" gives separateur 10, folder "C:\Dossier\" and
                // pattern "*.txt"; a bare "*.txt" gives -1, so the folder is "." and the pattern
                // is the whole mask.
                int separateur = fileMask.LastIndexOfAny(new char[] { '\\', '/' });
                string dossier = separateur < 0 ? "." : fileMask.Substring(0, separateur + 1);
                string filtre = fileMask.Substring(separateur + 1);
                entries = new DirectoryInfo(dossier).EnumerateFileSystemInfos(filtre).GetEnumerator();
            }
            if (!entries.MoveNext())
            {
                // Current is null before the first MoveNext and again after the last entry.
                current = null;
                return false;
            }
            WIN32_FIND_DATA findData = new WIN32_FIND_DATA(entries.Current);
            current = new FoundFileData(ref findData);
            return true;
        }

        /// <summary>
        /// Clearing entries is enough: the next MoveNext sees null and enumerates the folder
        /// afresh, picking up any change made since.
        /// </summary>
        public void Reset()
        {
            Dispose();
        }

        public void Dispose()
        {
            if (entries != null)
            {
                entries.Dispose();
                entries = null;
            }
        }
    }

    [StructLayout(LayoutKind.Sequential)]
    internal struct FILETIME
    {
        public uint dwLowDateTime;
        public uint dwHighDateTime;

        public FILETIME(DateTime date)
        {
            // ToFileTime gives 100-ns ticks since 1601 in UTC; the casts keep the low 32 bits and
            // then the high 32 bits.
            long fileTime = date.ToFileTime();
            dwLowDateTime = (uint)fileTime;
            dwHighDateTime = (uint)(fileTime >> 32);
        }
    }

    [StructLayout(LayoutKind.Sequential, CharSet = CharSet.Auto)]
    internal struct WIN32_FIND_DATA
    {
        public uint dwFileAttributes;
        public FILETIME ftCreationTime;
        public FILETIME ftLastAccessTime;
        public FILETIME ftLastWriteTime;
        public uint nFileSizeHigh;
        public uint nFileSizeLow;
        public uint dwReserved0;
        public uint dwReserved1;
        /// <summary>
        /// 260 and 14 match the fixed character arrays cFileName[MAX_PATH] and
        /// cAlternateFileName[14] of the Win32 layout.
        /// </summary>
        [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 260)]
        public string cFileName;
        [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 14)]
        public string cAlternateFileName;

        public WIN32_FIND_DATA(FileSystemInfo entree)
        {
            // Only files have a length; a directory gets size 0. The 64-bit length is split so
            // that (high << 32) | low restores it.
            ulong taille = entree is FileInfo ? (ulong)((FileInfo)entree).Length : 0;
            dwFileAttributes = (uint)entree.Attributes;
            ftCreationTime = new FILETIME(entree.CreationTime);
            ftLastAccessTime = new FILETIME(entree.LastAccessTime);
            ftLastWriteTime = new FILETIME(entree.LastWriteTime);
            nFileSizeHigh = (uint)(taille >> 32);
            nFileSizeLow = (uint)taille;
            dwReserved0 = 0;
            dwReserved1 = 0;
            cFileName = entree.Name;
            // No short 8.3 name is looked up, so the alternate name is left empty.
            cAlternateFileName = string.Empty;
        }
    }
}
