namespace ICSharpCode.SharpZipLib.Zip
{
    /// <summary>
    /// Strategy to employ when <see cref="ZipFile.TestArchive(bool, TestStrategy, ZipTestResultHandler)">testing</see>
    /// zip archive contents.
    /// </summary>
    public enum TestStrategy
    {
        /// <summary>
        /// Find the first error only.
        /// </summary>
        FindFirstError,

        /// <summary>
        /// Find all possible errors.
        /// </summary>
        FindAllErrors,
    }
}
