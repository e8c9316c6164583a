// Stands in for the garreRel marketplace API of 008's PelbeZo client: starts MarketplaceApiServer by hand.
using System;
using System.IO;
using System.Threading;
using Newtonsoft.Json.Linq;

namespace MarketplaceServer
{
    public static class Program
    {
        // MarketplaceServer.exe [port [seed.json]]: listens on http://127.0.0.1:port/erp/v1/ (default
        // 5008) with the API keys, marketplaces, reasons and orders of seed.json; Ctrl+C stops it.
        public static void Main(string[] args)
        {
            var server = new MarketplaceApiServer(args.Length > 0 ? int.Parse(args[0]) : 5008);
            if (args.Length > 1)
                server.Load(JObject.Parse(File.ReadAllText(args[1])));
            server.Start();
            Console.WriteLine("Marketplace server on " + server.BaseUrl);
            Thread.Sleep(Timeout.Infinite);
        }
    }
}
