using System;

namespace ICSharpCode.SharpZipLib.Core
{
    /// <summary>
    /// Delegate invoked during processing of files or directories
    /// </summary>
    /// <param name="sender">The <see cref="object">source</see> of the event.</param>
    /// <param name="e">The <see cref="ProgressEventArgs">event arguments</see>.</param>
    public delegate void ProgressHandler(object sender, ProgressEventArgs e);
}
