// Stands in for the CRM/loyalty web services 012 calls: starts the hello again, Point4More and BRG CRM stand-ins by hand.
using System;
using System.IO;
using System.Threading;
using Newtonsoft.Json.Linq;

namespace CrmServers
{
    public static class Program
    {
        // CrmServers.exe [port [seed.json]]: hello again on port (default 5017), Point4More on
        // port+1, BRG CRM on port+2, each loaded with its part of seed.json ("helloAgain",
        // "point4More", "brgCrm"); Ctrl+C stops them.
        public static void Main(string[] args)
        {
            int port = args.Length > 0 ? int.Parse(args[0]) : 5017;
            JObject seed = args.Length > 1 ? JObject.Parse(File.ReadAllText(args[1])) : new JObject();
            CrmServer[] servers = { new HelloAgainServer(port), new Point4MoreServer(port + 1), new BrgCrmServer(port + 2) };
            string[] names = { "helloAgain", "point4More", "brgCrm" };
            for (int i = 0; i < servers.Length; i++) {
                servers[i].Load((JObject)seed[names[i]] ?? new JObject());
                servers[i].Start();
                Console.WriteLine(names[i] + " on " + servers[i].BaseUrl);
            }
            Thread.Sleep(Timeout.Infinite);
        }
    }
}
