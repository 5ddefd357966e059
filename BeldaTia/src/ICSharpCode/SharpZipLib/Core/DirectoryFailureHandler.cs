using System;

namespace ICSharpCode.SharpZipLib.Core
{
    /// <summary>
    /// Delegate invoked when a
    /// <see cref="DirectoryFilter">directory</see> causes an exception.
    /// </summary>
    /// <param name="sender">The <see cref="object">source</see> of the event.</param>
    /// <param name="e">The <see cref="ScanFailureEventArgs">event arguments</see>.</param>
    /// <remarks>This delegate is invoked when a <see cref="DirectoryFilter">directory</see> fails.</remarks>
    public delegate void DirectoryFailureHandler(object sender, ScanFailureEventArgs e);
}
