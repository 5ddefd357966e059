using System;

namespace ICSharpCode.SharpZipLib.Core
{
    /// <summary>
    /// Delegate invoked when a directory is processed.
    /// </summary>
    /// <param name="sender">The <see cref="object">source</see> of the event.</param>
    /// <param name="e">The <see cref="DirectoryEventArgs">event arguments</see>.</param>
    /// <remarks>Directory processing actions are invoked before file processing actions.</remarks>
    public delegate void ProcessDirectoryHandler(object sender, DirectoryEventArgs e);
}
