namespace ICSharpCode.SharpZipLib.Zip.Compression
{
    /// <summary>
    /// Deflate strategy.
    /// </summary>
    public enum DeflateStrategy
    {
        // The values are important and correspond to the values in "zlib.h"

        /// <summary>
        /// The default strategy, which will work best in most cases.
        /// </summary>
        Default = 0,

        /// <summary>
        /// The filter strategy is appropriate for filtered data.
        /// It is almost default except for the use of the huffman trees.
        /// </summary>
        Filtered = 1,

        /// <summary>
        /// The HuffmanOnly strategy, it does not look for matches.
        /// </summary>
        HuffmanOnly = 2,
    }
}
