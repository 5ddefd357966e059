namespace ICSharpCode.SharpZipLib.Zip
{
    /// <summary>
    /// Determines how updates to a zip file are applied.
    /// </summary>
    public enum FileUpdateMode
    {
        /// <summary>
        /// Use a safe save strategy when updating zip files to avoid data loss in the event of a write error
        /// </summary>
        Safe,

        /// <summary>
        /// Direct update emulates the behaviour prior to version 1.2 and is provided for backwards compatibility
        /// It is unsafe because an error during updating may corrupt the original archive (Which was
        /// the normal behaviour prior to version 1.2)
        /// </summary>
        Direct,
    }
}
