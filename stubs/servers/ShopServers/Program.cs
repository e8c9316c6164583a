// Starts the stand-ins of 019's partner servers by hand: Futura4ECS SOAP (TLS), Tradebyte REST, SPoCC REST and a shop trigger.
using System;
using System.IO;
using System.Threading;
using Newtonsoft.Json.Linq;

namespace ShopServers
{
    public static class Program
    {
        // ShopServers.exe [futuraPort tradebytePort spoccPort [seed.json [triggerPort]]]: defaults 5443, 5020, 5021,
        // 5022; the seed holds "futura", "tradebyte" and "spocc" objects as the Load methods read them. Ctrl+C stops.
        public static void Main(string[] args)
        {
            JObject seed = args.Length > 3 ? JObject.Parse(File.ReadAllText(args[3])) : new JObject();
            var futura = new FuturaServer(args.Length > 0 ? int.Parse(args[0]) : 5443);
            var tradebyte = new TradebyteServer(args.Length > 1 ? int.Parse(args[1]) : 5020);
            var spocc = new SPoCCServer(args.Length > 2 ? int.Parse(args[2]) : 5021);
            var trigger = new ShopTriggerServer(args.Length > 4 ? int.Parse(args[4]) : 5022);
            if (seed["futura"] is JObject f) futura.Load(f);
            if (seed["tradebyte"] is JObject t) tradebyte.Load(t);
            if (seed["spocc"] is JObject s) spocc.Load(s);
            Console.WriteLine("Futura4ECS " + futura.Url + ", Tradebyte " + tradebyte.Url + ", SPoCC " + spocc.Url + ", shop trigger " + trigger.Url);
            Thread.Sleep(Timeout.Infinite);
        }
    }
}
