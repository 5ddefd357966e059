namespace ICSharpCode.SharpZipLib.Zip
{
    /// <summary>
    /// The kind of compression used for an entry in an archive
    /// </summary>
    public enum CompressionMethod
    {
        /// <summary>
        /// Stored - The entry is stored (no compression) in the archive.
        /// </summary>
        Stored = 0,

        /// <summary>
        /// Deflate - The entry is deflated (i.e. compressed) in the archive.
        /// </summary>
        Deflated = 8,

        /// <summary>
        /// Enhanced Deflate using Deflate64(tm).
        /// </summary>
        Deflate64 = 9,

        /// <summary>
        /// Compression using BZip2
        /// </summary>
        BZip2 = 12,

        /// <summary>
        /// WinZip AES encryption.
        /// </summary>
        WinZipAES = 99,
    }
}
