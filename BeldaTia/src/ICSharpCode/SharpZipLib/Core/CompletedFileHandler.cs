using System;

namespace ICSharpCode.SharpZipLib.Core
{
    /// <summary>
    /// Delegate invoked when a file has been completely scanned.
    /// </summary>
    /// <param name="sender">The <see cref="object">source</see> of the event.</param>
    /// <param name="e">The <see cref="ScanEventArgs">arguments</see> for this event</param>
    /// <remarks>
    /// This delegate is not invoked for directories.
    /// </remarks>
    public delegate void CompletedFileHandler(object sender, ScanEventArgs e);
}
