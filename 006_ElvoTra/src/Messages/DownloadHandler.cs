using CefSharp;

namespace ElvoTra.Messages
{
    /// <summary>
    /// The pay page offers no downloads, so there is nothing to handle.
    /// </summary>
    class DownloadHandler : IDownloadHandler
    {
    }
}
