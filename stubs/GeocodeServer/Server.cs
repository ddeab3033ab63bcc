// Replacement for the web geocoding service that dalnoNex.Xml.KML.GeoCode asks: answers
// GET <prefix>maps/geo?q=<address>&output=csv&key=<key> with one CSV line "status,accuracy,latitude,longitude"
// looked up in a gazetteer file, on 127.0.0.1 only.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Net;
using System.Text;
using System.Text.RegularExpressions;
using System.Threading;

namespace GeocodeServer
{
    public class Server
    {
        // Status codes of the service, as GeoCode.StatusEnum reads them.
        public const int Success = 200, BadRequest = 400, MissingQuery = 601, UnknownAddress = 602, BadKey = 610, TooManyQueries = 620;

        private readonly HttpListener _listener = new HttpListener();
        private readonly Dictionary<string, string> _places = new Dictionary<string, string>();
        private readonly TimeSpan _minInterval;
        private DateTime _lastQuery = DateTime.MinValue;

        /// <summary>Serves on http://127.0.0.1:port/. Queries closer together than minIntervalMs get 620.</summary>
        public Server(int port, string gazetteerFile, int minIntervalMs)
        {
            // One place a line: address|accuracy|latitude|longitude; lines starting with # are comments.
            foreach (string line in File.ReadAllLines(gazetteerFile))
            {
                string[] f = line.Split('|');
                if (f.Length == 4 && !line.StartsWith("#"))
                    _places[Normalise(f[0])] = f[1].Trim() + "," + f[2].Trim() + "," + f[3].Trim();
            }
            _minInterval = TimeSpan.FromMilliseconds(minIntervalMs);
            _listener.Prefixes.Add("http://127.0.0.1:" + port + "/");
        }

        public void Start()
        {
            _listener.Start();
            new Thread(Serve) { IsBackground = true }.Start();
        }

        public void Stop()
        {
            _listener.Close();
        }

        private void Serve()
        {
            while (_listener.IsListening)
            {
                HttpListenerContext context;
                try { context = _listener.GetContext(); }
                catch (Exception) { return; }
                byte[] body = Encoding.UTF8.GetBytes(Answer(context.Request.Url.AbsolutePath, context.Request.QueryString["q"],
                                                            context.Request.QueryString["output"], context.Request.QueryString["key"]));
                context.Response.ContentType = "text/plain; charset=utf-8";
                context.Response.OutputStream.Write(body, 0, body.Length);
                context.Response.Close();
            }
        }

        /// <summary>The CSV line for one request.</summary>
        public string Answer(string path, string address, string output, string key)
        {
            lock (_places)
            {
                DateTime now = DateTime.UtcNow;
                bool tooSoon = now - _lastQuery < _minInterval;
                _lastQuery = now;
                if (tooSoon) return TooManyQueries + ",0,0,0";
            }
            if (path != "/maps/geo" || output != "csv") return BadRequest + ",0,0,0";
            if (string.IsNullOrEmpty(key)) return BadKey + ",0,0,0";
            if (string.IsNullOrWhiteSpace(address)) return MissingQuery + ",0,0,0";
            string place;
            // Only an exact match of the normalised address is found, whereas a real geocoding
            // service also resolves partial or differently written addresses.
            return _places.TryGetValue(Normalise(address), out place) ? Success + "," + place : UnknownAddress + ",0,0,0";
        }

        private static string Normalise(string address)
        {
            return Regex.Replace(address.Trim().ToUpperInvariant(), @"[\s,]+", " ");
        }

        // GeocodeServer [port [gazetteer file [min ms between queries]]]
        public static void Main(string[] args)
        {
            int port = args.Length > 0 ? int.Parse(args[0], CultureInfo.InvariantCulture) : 8765;
            string file = args.Length > 1 ? args[1] : Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "gazetteer.txt");
            int interval = args.Length > 2 ? int.Parse(args[2], CultureInfo.InvariantCulture) : 0;
            Server server = new Server(port, file, interval);
            server.Start();
            Console.WriteLine("Geocode server on http://127.0.0.1:" + port + "/maps/geo (" + server._places.Count + " places); Ctrl+C ends it.");
            Thread.Sleep(Timeout.Infinite);
        }
    }
}
