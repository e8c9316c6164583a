// Stand-in for a web shop's import trigger (HTTP GET on 127.0.0.1) that 019's exports call after the export file is in place.
using System;
using System.Collections.Generic;
using CarrierServers;

namespace ShopServers
{
    /// <summary>
    /// Answers every GET with 200 "OK" and keeps its path and query; other methods get 405.
    /// </summary>
    public class ShopTriggerServer : IDisposable
    {
        readonly HttpServer m_server;

        /// <summary>Every GET path with its query, in order.</summary>
        public readonly List<string> Aufrufe = new List<string>();

        public string Url => "http://127.0.0.1:" + m_server.Port + "/";

        public ShopTriggerServer(int port = 0)
        {
            m_server = new HttpServer(port, null, Route);
        }

        public void Dispose() { m_server.Dispose(); }

        HttpResponse Route(HttpRequest req)
        {
            if (req.Method != "GET")
                return HttpResponse.Text(405, "text/plain", "GET only");
            lock (Aufrufe)
                Aufrufe.Add(req.Path);
            return HttpResponse.Text(200, "text/plain", "OK");
        }
    }
}
