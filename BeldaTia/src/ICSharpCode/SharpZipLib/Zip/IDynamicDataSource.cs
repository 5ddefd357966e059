using System.IO;

namespace ICSharpCode.SharpZipLib.Zip
{
    /// <summary>
    /// Represents a source of data that can be evaluated multiple times.
    /// </summary>
    public interface IDynamicDataSource
    {
        /// <summary>
        /// Get a data source.
        /// </summary>
        /// <param name="entry">Entry to do this (<see cref="ZipEntry"/>).</param>
        /// <param name="name">Name of archive.</param>
        /// <returns>Returns a <see cref="Stream"/> to use while processing the <see cref="ZipEntry"/>.</returns>
        Stream GetSource(ZipEntry entry, string name);
    }
}
