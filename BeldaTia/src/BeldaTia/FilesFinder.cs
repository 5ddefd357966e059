using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;

namespace BeldaTia
{
    /// <summary>
    ///     Incapsulate traversing folder.
    /// </summary>
    public class FilesFinder : IEnumerable<FoundFileData>
    {
        /// <summary>
        ///     Specified a folder to find.
        /// </summary>
        private readonly string fileMask;
        /// <summary>
        ///     Create instance and specify folder to find.
        /// </summary>
        /// <param name="fileName">A folder to find.</param>
        public FilesFinder(string fileName)
        {
            // The mask is stored as given and only passed on to each new enumerator.
            this.fileMask = fileName;
        }

        #region IEnumerable<FoundFileData> Members
        /// <summary>
        /// Each call starts a new FilesFinderEnumerator, so the same finder can be enumerated more
        /// than once.
        /// </summary>
        public IEnumerator<FoundFileData> GetEnumerator()
        {
            return new FilesFinderEnumerator(fileMask);
        }
        #endregion
        #region IEnumerable Members
        IEnumerator IEnumerable.GetEnumerator()
        {
            return GetEnumerator();
        }
        #endregion
    }

    /// <summary>
    ///     This class incapsulate file and folder information
    ///     returned from traversing a folder using <see cref="FilesFinder"/>.
    /// </summary>
    public class FoundFileData
    {
        /// <summary>
        ///     Gets or sets a FileAttributes of founded file.
        /// </summary>
        public FileAttributes Attributes;
        /// <summary>
        ///     Gets or sets a CreationTime of founded file.
        /// </summary>
        public DateTime CreationTime;
        /// <summary>
        ///     Gets or sets a LastAccessTime of founded file.
        /// </summary>
        public DateTime LastAccessTime;
        /// <summary>
        ///     Gets or sets a LastWriteTime of founded file.
        /// </summary>
        public DateTime LastWriteTime;
        /// <summary>
        ///     Gets or sets a Size of founded file.
        /// </summary>
        public ulong Size;
        /// <summary>
        ///     Gets or sets a Name of founded file.
        /// </summary>
        public string FileName;
        /// <summary>
        ///     Gets or sets a AlternateFileName of founded file.
        /// </summary>
        public string AlternateFileName;

        /// <summary>
        /// Win32 FILETIME values and the file size come as two 32-bit halves, joined as (high
        /// &lt;&lt; 32) + low. For example high 1 and low 5 give 4,294,967,301.
        /// </summary>
        internal FoundFileData(ref WIN32_FIND_DATA findData)
        {
            Attributes = (FileAttributes)findData.dwFileAttributes;
            // FromFileTime reads 100-ns ticks since 1601 UTC and returns local time.
            CreationTime = DateTime.FromFileTime(
                ((long)findData.ftCreationTime.dwHighDateTime << 32) +
                    findData.ftCreationTime.dwLowDateTime);
            LastAccessTime = DateTime.FromFileTime(
                ((long)findData.ftLastAccessTime.dwHighDateTime << 32) +
                    findData.ftLastAccessTime.dwLowDateTime);
            LastWriteTime = DateTime.FromFileTime(
                ((long)findData.ftLastWriteTime.dwHighDateTime << 32) +
                    findData.ftLastWriteTime.dwLowDateTime);
            // Cast to ulong before shifting, so the high half is not shifted out of a 32-bit
            // value.
            Size = ((ulong)findData.nFileSizeHigh << 32) + findData.nFileSizeLow;
            FileName = findData.cFileName;
            AlternateFileName = findData.cAlternateFileName;
        }
    }
}
