// Stands in for the TradeByte message interface: starts TradeByteHost by hand.
using System;
using System.Linq;
using System.Threading;
using System.Xml.Linq;

namespace TradeByteServer
{
    public static class Program
    {
        // TradeByteServer.exe port account channel user password [messages.xml]: serves the message
        // list of the account and channel on http://127.0.0.1:port/, with the messages of the file
        // (a MESSAGE_LIST as the server answers it; each MESSAGE's elements are its fields, the
        // server numbers them) queued at the start; Ctrl+C stops it.
        public static void Main(string[] args)
        {
            if (args.Length < 5)
            {
                Console.WriteLine("TradeByteServer port account channel user password [messages.xml]");
                return;
            }
            TradeByteHost host = new TradeByteHost(int.Parse(args[0]), args[1], args[2], args[3], args[4]);
            if (args.Length > 5)
                foreach (XElement nachricht in XDocument.Load(args[5]).Root.Elements("MESSAGE"))
                    host.Melde(nachricht.Elements().Where(e => e.Name != "MESSAGE_ID").ToDictionary(e => e.Name.LocalName, e => e.Value));
            Console.WriteLine("TradeByte server on " + host.BaseUrl);
            Thread.Sleep(Timeout.Infinite);
        }
    }
}
