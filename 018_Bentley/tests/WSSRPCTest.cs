/*
 * Integration tests for the WSSRPC client. A one-time setup starts SharePointServer.Program on a
 * free loopback port, in a background thread, over a fresh temp folder that holds a "Shared
 * Documents" folder. The tests then read the icon map and the site schema through the client. They
 * also send repeated requests through one connection group and expect a wrong password to raise
 * WSSRPCException.
 */
using System;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Threading;
using System.Xml;
using NUnit.Framework;

[TestFixture]
public class WSSRPCTest
{
    private string m_siteUrl;

    [OneTimeSetUp]
    public void StartServer()
    {
        // Requests time out after 5 s (the setting WebRequestConfiguration reads), so a request left waiting shows at once
        Environment.SetEnvironmentVariable("SPHttpTimeout", "5");
        string folder = Path.Combine(Path.GetTempPath(), "wssrpc-" + Guid.NewGuid().ToString("N"));
        Directory.CreateDirectory(Path.Combine(folder, "Shared Documents"));
        // Port 0 lets the system pick a free port; the probe is stopped again so the server can
        // bind that port.
        TcpListener probe = new TcpListener(IPAddress.Loopback, 0);
        probe.Start();
        int port = ((IPEndPoint)probe.LocalEndpoint).Port;
        probe.Stop();
        // Background, so the server thread does not keep the test process alive after the tests
        // end.
        new Thread(() => SharePointServer.Program.Main(new[] { port.ToString(), folder })) { IsBackground = true }.Start();
        for (int i = 0; i < 100; i++)   // until the server listens, 10 s at most
        {
            // A connection succeeds only once the server listens; a refused one throws
            // SocketException and the loop waits 100 ms.
            try { using (new TcpClient("127.0.0.1", port)) break; }
            catch (SocketException) { Thread.Sleep(100); }
        }
        m_siteUrl = "http://127.0.0.1:" + port + "/sites/demo";
    }

    private Bentley.WSSRPC.WSSRPC Client()
    {
        return new Bentley.WSSRPC.WSSRPC { Credentials = new NetworkCredential("alice", "secret", "DEMO"), ConnectionGroup = "one group" };
    }

    [Test]
    public void GetDocIconFileReadsTheServersIconMap()
    {
        XmlDocument icons = Client().GetDocIconFile(m_siteUrl);
        Assert.AreEqual("ictxt.gif", icons.SelectSingleNode("/DocIcons/ByExtension/Mapping[@Key='txt']/@Value").Value);
        Assert.AreEqual("icgen.gif", icons.SelectSingleNode("/DocIcons/Default/Mapping/@Value").Value);
    }

    [Test]
    public void RequestsAfterTheSecondOnOneConnectionGroupDoNotTimeOut()
    {
        Bentley.WSSRPC.WSSRPC client = Client();
        // Four calls on one client and connection group, followed by a different request on the
        // same group.
        for (int i = 0; i < 4; i++)
            Assert.IsNotNull(client.GetDocIconFile(m_siteUrl).DocumentElement);
        Assert.AreEqual("Shared Documents", client.GetSiteSchema(m_siteUrl).SelectSingleNode("/Project/Lists/List/@Title").Value);
    }

    [Test]
    public void AWrongPasswordIsAnRpcError()
    {
        Bentley.WSSRPC.WSSRPC client = new Bentley.WSSRPC.WSSRPC { Credentials = new NetworkCredential("alice", "wrong", "DEMO") };
        Assert.Throws<Bentley.WSSRPC.WSSRPCException>(() => client.GetDocIconFile(m_siteUrl));
    }
}
