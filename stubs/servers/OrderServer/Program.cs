// Stands in for the marketplace order API (v2) of 013's AlnoNorOrder: starts OrderApiServer by hand.
using System;
using System.IO;
using System.Threading;
using Newtonsoft.Json.Linq;

namespace OrderServer
{
    public static class Program
    {
        // OrderServer.exe [port [seed.json]]: listens on http://127.0.0.1:port/ (default 5013) with
        // the orders, stores and parcel options of seed.json; Ctrl+C stops it.
        public static void Main(string[] args)
        {
            var server = new OrderApiServer(args.Length > 0 ? int.Parse(args[0]) : 5013);
            if (args.Length > 1)
                server.Load(JObject.Parse(File.ReadAllText(args[1])));
            server.Start();
            Console.WriteLine("Order server on " + server.BaseUrl);
            Thread.Sleep(Timeout.Infinite);
        }
    }
}
