using System.IO;

namespace ICSharpCode.SharpZipLib.Zip
{
    /// <summary>
    /// Represents a source of data that can only be read once.
    /// </summary>
    public interface IStaticDataSource
    {
        /// <summary>
        /// Get a source of data.
        /// </summary>
        /// <returns>Returns a <see cref="Stream"/> for reading data.</returns>
        Stream GetSource();
    }
}
