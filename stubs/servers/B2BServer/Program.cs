// Stand-in of the supplier's B2B SOAP service: starts AlrovanService on 127.0.0.1 until Enter or Ctrl+C.
using System;
using System.IO;
using System.Threading;
using System.Xml.Linq;

namespace B2BServer
{
    static class Program
    {
        // B2BServer.exe [port [seed.xml]]: https://127.0.0.1:port/ (default 18443) with the logins
        // and items of seed.xml (see AlrovanService.Load).
        static void Main(string[] args)
        {
            using (var service = new AlrovanService(args.Length > 0 ? int.Parse(args[0]) : 18443))
            {
                if (args.Length > 1) service.Load(XElement.Load(args[1]));
                Console.WriteLine("B2B stand-in on " + service.Url);
                var stop = new ManualResetEvent(false);
                Console.CancelKeyPress += (s, e) => { e.Cancel = true; stop.Set(); };
                new Thread(() => { if (Console.ReadLine() != null) stop.Set(); }) { IsBackground = true }.Start();
                stop.WaitOne();
            }
        }
    }
}
