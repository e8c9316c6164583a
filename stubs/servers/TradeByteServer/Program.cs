// Stands in for the TradeByte message interface: starts TradeByteHost by hand.
using System;
using System.Threading;

namespace TradeByteServer
{
    public static class Program
    {
        // TradeByteServer.exe port account channel user password: serves the (empty) message list
        // of the account and channel on http://127.0.0.1:port/; Ctrl+C stops it.
        public static void Main(string[] args)
        {
            if (args.Length < 5)
            {
                Console.WriteLine("TradeByteServer port account channel user password");
                return;
            }
            TradeByteHost host = new TradeByteHost(int.Parse(args[0]), args[1], args[2], args[3], args[4]);
            Console.WriteLine("TradeByte server on " + host.BaseUrl);
            Thread.Sleep(Timeout.Infinite);
        }
    }
}
