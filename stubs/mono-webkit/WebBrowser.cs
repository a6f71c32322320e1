// Stand-in for a web page renderer: Mono's WebBrowser control loads this assembly when
// MONO_BROWSER_ENGINE=webkit. It renders nothing; each navigation is reported as loaded, so the
// control raises DocumentCompleted.
using System;
using System.Threading;
using Mono.WebBrowser;
using Mono.WebBrowser.DOM;

namespace Mono.WebKit
{
    /// <summary>
    /// Load only marks the object initialized; both Go overloads taking a URL raise LoadFinished
    /// for it, ignoring any flags, while every other method does nothing or returns false, Window
    /// and Document are null, and no other event is raised.
    /// </summary>
    public class WebBrowser : IWebBrowser, INavigation
    {
        bool initialized;

        public bool Load(IntPtr handle, int width, int height) { initialized = true; return true; }
        public bool Initialized => initialized;
        public INavigation Navigation => this;
        public bool Offline { get; set; }

        // The load is reported from the message loop, as a real page load would be.
        public void Go(string url)
        {
            SynchronizationContext context = SynchronizationContext.Current;
            // Without a synchronization context, LoadFinished is raised before Go returns.
            if (context == null)
                LoadFinished?.Invoke(this, new LoadFinishedEventArgs(url));
            else
                context.Post(_ => LoadFinished?.Invoke(this, new LoadFinishedEventArgs(url)), null);
        }

        public void Go(string url, LoadFlags flags) { Go(url); }

        public event LoadFinishedEventHandler LoadFinished;

        // Nothing below is drawn, scripted or browsed: there is no page.
        public IWindow Window => null;
        public IDocument Document => null;
        public bool CanGoBack => false;
        public bool CanGoForward => false;
        public int HistoryCount => 0;
        public bool Back() { return false; }
        public bool Forward() { return false; }
        public void Home() { }
        public void Reload() { }
        public void Reload(ReloadOption option) { }
        public void Stop() { }
        public void Go(int index) { }
        public void Go(int index, bool relative) { }
        public void Shutdown() { }
        public void FocusIn(FocusOption focus) { }
        public void FocusOut() { }
        public void Activate() { }
        public void Deactivate() { }
        public void Resize(int width, int height) { }
        public void Render(byte[] data) { }
        public void Render(string html) { }
        public void Render(string html, string uri, string contentType) { }
        public void ExecuteScript(string script) { }

#pragma warning disable 67
        public event NodeEventHandler KeyDown, KeyPress, KeyUp, MouseClick, MouseDoubleClick, MouseDown,
            MouseEnter, MouseLeave, MouseMove, MouseUp;
        public event EventHandler Focus;
        public event CreateNewWindowEventHandler CreateNewWindow;
        public event AlertEventHandler Alert;
        public event LoadStartedEventHandler LoadStarted;
        public event LoadCommitedEventHandler LoadCommited;
        public event ProgressChangedEventHandler ProgressChanged;
        public event StatusChangedEventHandler StatusChanged;
        public event SecurityChangedEventHandler SecurityChanged;
        public event ContextMenuEventHandler ContextMenuShown;
        public event NavigationRequestedEventHandler NavigationRequested;
#pragma warning restore 67
    }
}
