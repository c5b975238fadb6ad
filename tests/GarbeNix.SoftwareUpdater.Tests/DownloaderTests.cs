using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Threading.Tasks;
using GarbeNix.SoftwareUpdater;
using Xunit;

public class DownloaderTests
{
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
            var server = Task.Run(() =>
            {
                var context = listener.GetContext();
                context.Response.ContentLength64 = payload.Length;
                context.Response.OutputStream.Write(payload, 0, payload.Length);
                context.Response.Close();
            });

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
    public void DownloadFileReturnsWhenTheServerRefuses()
    {
        var listener = new System.Net.Sockets.TcpListener(IPAddress.Loopback, 0);
        listener.Start();
        var port = ((IPEndPoint)listener.LocalEndpoint).Port;
        listener.Stop();
        var localPath = Path.Combine(Path.GetTempPath(), Guid.NewGuid() + ".msi");

        var download = Task.Run(() => new Downloader().DownloadFile("http://127.0.0.1:" + port + "/setup.msi", localPath));

        Assert.True(download.Wait(30000));
        File.Delete(localPath);
    }
}
