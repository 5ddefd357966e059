using System;

namespace ICSharpCode.SharpZipLib.Core
{
    /// <summary>
    /// Delegate invoked when an
    /// <see cref="FileFilter">file</see> causes an exception.
    /// </summary>
    /// <param name="sender">The <see cref="object">source</see> of the event.</param>
    /// <param name="e">The <see cref="ScanFailureEventArgs">event arguments</see>.</param>
    public delegate void FileFailureHandler(object sender, ScanFailureEventArgs e);
}
