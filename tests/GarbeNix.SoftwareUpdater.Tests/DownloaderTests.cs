using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Threading;
using System.Threading.Tasks;
using GarbeNix.SoftwareUpdater;
using Xunit;

public class DownloaderTests
{
    private static Task ServeOnce(HttpListener listener, byte[] payload)
    {
        return Task.Run(() =>
        {
            var context = listener.GetContext();
            context.Response.ContentLength64 = payload.Length;
            context.Response.OutputStream.Write(payload, 0, payload.Length);
            context.Response.Close();
        });
    }

    [Fact]
    public void DownloadFileWritesTheServedBytesAndReportsProgress()
    {
        var payload = new byte[256 * 1024];
        new Random(7).NextBytes(payload);
        var prefix = "http://127.0.0.1:" + new Random().Next(20000, 40000) + "/";
        var localPath = Path.Combine(Path.GetTempPath(), Guid.NewGuid() + ".msi");
        using (var listener = new HttpListener())
        {
            listener.Prefixes.Add(prefix);
            listener.Start();
            var server = ServeOnce(listener, payload);

            var progress = new List<DownloadProgressEventArgs>();
            var downloader = new Downloader();
            downloader.DownloadProgressChanged += (s, e) => { lock (progress) progress.Add(e); };
            downloader.DownloadFile(prefix + "setup.msi?ProductCode=X&Version=1.0", localPath);
            server.Wait(5000);

            try
            {
                Assert.Equal(payload, File.ReadAllBytes(localPath));
                Assert.NotEmpty(progress);
                Assert.Contains(progress, p => p.BytesReceived == payload.Length && p.TotalBytesToReceive == payload.Length);
            }
            finally
            {
                File.Delete(localPath);
            }
        }
    }

    [Fact]
    public void DownloadFileThrowsWhenTheServerRefuses()
    {
        var listener = new System.Net.Sockets.TcpListener(IPAddress.Loopback, 0);
        listener.Start();
        var port = ((IPEndPoint)listener.LocalEndpoint).Port;
        listener.Stop();
        var localPath = Path.Combine(Path.GetTempPath(), Guid.NewGuid() + ".msi");

        var download = Task.Run(() => new Downloader().DownloadFile("http://127.0.0.1:" + port + "/setup.msi", localPath));

        var error = Assert.Throws<AggregateException>(() => download.Wait(30000));
        Assert.IsType<WebException>(error.InnerException);
        File.Delete(localPath);
    }

    // Called from a thread whose synchronization context runs nothing while that thread waits, as a UI thread does.
    [Fact]
    public void DownloadFileReturnsOnAThreadWithASynchronizationContext()
    {
        var payload = new byte[1024];
        var prefix = "http://127.0.0.1:" + new Random().Next(20000, 40000) + "/";
        var localPath = Path.Combine(Path.GetTempPath(), Guid.NewGuid() + ".msi");
        using (var listener = new HttpListener())
        {
            listener.Prefixes.Add(prefix);
            listener.Start();
            var server = ServeOnce(listener, payload);

            var download = Task.Run(() =>
            {
                SynchronizationContext.SetSynchronizationContext(new BlockedThreadContext());
                try
                {
                    new Downloader().DownloadFile(prefix + "setup.msi", localPath);
                }
                finally
                {
                    SynchronizationContext.SetSynchronizationContext(null);
                }
            });

            try
            {
                Assert.True(download.Wait(30000));
                server.Wait(5000);
                Assert.Equal(payload, File.ReadAllBytes(localPath));
            }
            finally
            {
                File.Delete(localPath);
            }
        }
    }

    private sealed class BlockedThreadContext : SynchronizationContext
    {
        public override void Post(SendOrPostCallback d, object state)
        {
        }
    }
}
