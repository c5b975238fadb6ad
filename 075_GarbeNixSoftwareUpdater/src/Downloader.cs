using System;
using System.ComponentModel;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Threading;

namespace GarbeNix.SoftwareUpdater
{
    public class Downloader
    {
        public delegate void DownloadProgressEventHandler(object sender, DownloadProgressEventArgs e);

        public event DownloadProgressEventHandler DownloadProgressChanged;

        //You can use an optional proxy
        public void DownloadFile(string url, string localPath)
        {

            DownloadFile(url, localPath, null);
        }

        /// <summary>
        /// Downloads a file from the internet to a local file path.
        /// </summary>
        /// <param name="url">Url to download from. </param>
        /// <param name="localPath">Local path to download to. </param>
        /// <param name="proxy">Optional proxy information. </param>        
        public void DownloadFile(string url, string localPath, System.Net.WebProxy proxy)
        {
            //First we create our web client
            using (System.Net.WebClient webClient = new System.Net.WebClient())
            {
                if (proxy != null)
                {
                    webClient.Proxy = proxy;
                }
                else
                {
                    // An empty proxy makes the request go direct instead of through the system
                    // default proxy settings.
                    webClient.Proxy = GlobalProxySelection.GetEmptyWebProxy();
                }

                //Now we attach an event to our progress changed
                webClient.DownloadProgressChanged += new DownloadProgressChangedEventHandler(WebClient_DownloadProgressChanged);
                webClient.DownloadFileCompleted += new AsyncCompletedEventHandler(WebClient_FileDownloadCompleted);
                //And start the download.

                // The single slot carries any failure from the completed handler back to this thread.
                object synclock = new object[1];
                // The lock must be held before the download starts so the completion pulse cannot
                // arrive before Wait and be lost, which would block forever.
                lock (synclock)
                {
                    // The lock object is passed as user state so the completed handler can pulse
                    // the same monitor.
                    SynchronizationContext previousContext = SynchronizationContext.Current;
                    SynchronizationContext.SetSynchronizationContext(null);
                    try
                    {
                        webClient.DownloadFileAsync(new Uri(url), localPath, synclock);
                    }
                    finally
                    {
                        SynchronizationContext.SetSynchronizationContext(previousContext);
                    }
                    // Wait releases the lock while blocked, letting the completed handler take it;
                    // this blocks even if the download fails or is cancelled, since completion
                    // still fires.
                    Monitor.Wait(synclock);
                    Exception downloadError = (Exception)((object[])synclock)[0];
                    if (downloadError != null)
                    {
                        throw downloadError;
                    }
                }               
            }
        
        }
        //This is our WebClient event handler to determine when processing is done
        private void WebClient_FileDownloadCompleted(object sender, AsyncCompletedEventArgs e)
        {
            // Pulse is only valid while holding the lock on the same object the caller waits on.
            lock (e.UserState)
            {
                ((object[])e.UserState)[0] = e.Error ?? (e.Cancelled ? new OperationCanceledException() : null);
                Monitor.Pulse(e.UserState);
            }
        }
        protected virtual void OnDownloadProgressChanged(System.Net.DownloadProgressChangedEventArgs e)
        {
            if ((DownloadProgressChanged != null))
            {
                // The percentage is copied as reported; for example, 512 of 2048 bytes arrives as
                // 25.
                DownloadProgressChanged(this, new DownloadProgressEventArgs(e.BytesReceived, e.TotalBytesToReceive, e.ProgressPercentage));
            }
        }

        //And our WebClient event handler to send progress messages
        private void WebClient_DownloadProgressChanged(object sender, System.Net.DownloadProgressChangedEventArgs e)
        {
            if ((DownloadProgressChanged != null))
            {
                this.OnDownloadProgressChanged(e);
            }
        }





    }
}
