using ICSharpCode.SharpZipLib.Zip;

/// <summary>
/// Creates tagged data values from raw bytes.
/// </summary>
internal interface ITaggedDataFactory
{
    /// <summary>
    /// Only data[offset] through data[offset + count - 1] belong to this tag.
    /// </summary>
    ITaggedData Create(short tagId, byte[] data, int offset, int count);
}
