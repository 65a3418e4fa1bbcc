// Stand-in for the CefSharp browser (CefSharp and CefSharp.WinForms), with only the members that
// ElvoTra's PaymentControl uses. It is no browser: it reads the page at the address, runs the
// page's scripts with Jint, each registered object bound under its name, and raises the events a
// browser raises when a page has loaded or failed to load.
using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using Jint;

namespace CefSharp
{
    public static class CefSharpSettings
    {
        public static bool LegacyJavascriptBindingEnabled { get; set; }
    }

    public enum CefErrorCode
    {
        None = 0,
        Failed = -2,
        Aborted = -3
    }

    public class LoadingStateChangedEventArgs : EventArgs
    {
        public LoadingStateChangedEventArgs(bool isLoading)
        {
            IsLoading = isLoading;
        }

        public bool IsLoading { get; private set; }
    }

    public class LoadErrorEventArgs : EventArgs
    {
        public LoadErrorEventArgs(CefErrorCode errorCode)
        {
            ErrorCode = errorCode;
        }

        public CefErrorCode ErrorCode { get; private set; }
    }

    /// <summary>
    /// The stand-in offers no downloads, so it calls nothing on its download handler.
    /// </summary>
    public interface IDownloadHandler
    {
    }
}

namespace CefSharp.WinForms
{
    public class ChromiumWebBrowser : Control
    {
        private readonly Dictionary<string, object> boundObjects = new Dictionary<string, object>();
        private string address;
        private Engine page;

        public ChromiumWebBrowser(string address)
        {
            this.address = address;
        }

        public IDownloadHandler DownloadHandler { get; set; }

        public event EventHandler<LoadingStateChangedEventArgs> LoadingStateChanged;
        public event EventHandler<LoadErrorEventArgs> LoadError;

        public void RegisterAsyncJsObject(string name, object objectToBind)
        {
            boundObjects[name] = objectToBind;
        }

        /// <summary>
        /// Like a browser, loads once the window exists, on its message loop.
        /// </summary>
        public void Load(string url)
        {
            address = url;
            if (IsHandleCreated)
                BeginInvoke(new Action(Navigate));
        }

        public void ExecuteScriptAsync(string script)
        {
            BeginInvoke(new Action(() => page.Execute(script)));
        }

        /// <summary>
        /// A load runs to its end in one go here, so there is nothing left to stop.
        /// </summary>
        public void Stop()
        {
        }

        protected override void OnHandleCreated(EventArgs e)
        {
            base.OnHandleCreated(e);
            BeginInvoke(new Action(Navigate));
        }

        /// <summary>
        /// A relative address is taken from the program's own folder.
        /// </summary>
        private void Navigate()
        {
            string html = "";
            if (address != "about:blank")
            {
                try
                {
                    Uri uri;
                    if (!Uri.TryCreate(address, UriKind.Absolute, out uri))
                        uri = new Uri(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, address));
                    using (WebClient client = new WebClient())
                        html = client.DownloadString(uri);
                }
                catch (Exception)
                {
                    LoadError?.Invoke(this, new LoadErrorEventArgs(CefErrorCode.Failed));
                    return;
                }
            }
            page = new Engine();
            foreach (KeyValuePair<string, object> boundObject in boundObjects)
                page.SetValue(boundObject.Key, boundObject.Value);
            foreach (Match script in Regex.Matches(html, @"<script[^>]*>(.*?)</script>", RegexOptions.Singleline | RegexOptions.IgnoreCase))
                page.Execute(script.Groups[1].Value);
            LoadingStateChanged?.Invoke(this, new LoadingStateChangedEventArgs(false));
        }
    }
}
