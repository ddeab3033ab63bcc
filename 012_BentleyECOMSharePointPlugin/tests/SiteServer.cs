/*
 * Starts the site server once, before every test in the assembly, and leaves its location and
 * settings in statics and environment variables. It writes the site folder first, including a site
 * file that gives two of the users write rights and the third none. It then picks a free port,
 * runs the server on a background thread, and waits until connections are accepted.
 */
using System;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Threading;
using NUnit.Framework;

/// <summary>Starts the replacement server, in this process, over a new site folder with two documents and three users.</summary>
[SetUpFixture]
public class SiteServer
{
    public static string Folder;
    public static string SiteUrl;

    [OneTimeSetUp]
    public void Start()
    {
        Folder = Path.Combine(Path.GetTempPath(), "spsite-" + Guid.NewGuid().ToString("N"));
        Directory.CreateDirectory(Path.Combine(Folder, "Shared Documents", "Drawings"));
        Directory.CreateDirectory(Path.Combine(Folder, ".site"));
        File.WriteAllText(Path.Combine(Folder, "Shared Documents", "plan.txt"), "plan");
        File.WriteAllText(Path.Combine(Folder, "Shared Documents", "Drawings", "section.txt"), "section");
        File.WriteAllText(Path.Combine(Folder, ".site", "site.xml"), "<Site title='Demo' nextId='1'>" +
            "<User id='1' login='DEMO\\alice' password='secret' canWrite='true'/><User id='2' login='DEMO\\bob' password='pw' canWrite='true'/>" +
            "<User id='3' login='DEMO\\carol' password='pw' canWrite='false'/></Site>");
        // Binding to port 0 lets the system choose a free port; the listener is stopped again so
        // that the server can bind to that port.
        TcpListener probe = new TcpListener(IPAddress.Loopback, 0);
        probe.Start();
        int port = ((IPEndPoint)probe.LocalEndpoint).Port;
        probe.Stop();
        // The thread is a background thread, so a server that never returns does not keep the test
        // process alive.
        new Thread(() => SharePointServer.Program.Main(new[] { port.ToString(), Folder })) { IsBackground = true }.Start();
        // The loop ends at the first successful connection; after 100 failed attempts it falls
        // through without an error, and the tests then fail on their own requests.
        for (int i = 0; i < 100; i++)   // until the server listens, 10 s at most
        {
            try { using (new TcpClient("127.0.0.1", port)) break; }
            catch (SocketException) { Thread.Sleep(100); }
        }
        SiteUrl = "http://127.0.0.1:" + port + "/sites/demo";
        // The work directory lies inside the temporary site folder.
        Environment.SetEnvironmentVariable("ECOM_WORKDIR", Path.Combine(Folder, ".work"));
        Environment.SetEnvironmentVariable("SPHttpTimeout", "10");   // a request left waiting fails in 10 s
    }
}
