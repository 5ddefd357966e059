namespace ICSharpCode.SharpZipLib.Zip
{
    /// <summary>
    /// Determines whether Zip64 extensions are required by a <see cref="ZipOutputStream"/>.
    /// </summary>
    public enum UseZip64
    {
        /// <summary>
        /// Zip64 is not used.
        /// </summary>
        Off,

        /// <summary>
        /// Zip64 is always used.
        /// </summary>
        On,

        /// <summary>
        /// Using Zip64 is determined dynamically.
        /// </summary>
        Dynamic,
    }
}
