// Stand-in carrier servers: starts the DHL/DPD/Austrian Post/ChannelGuru stand-ins on 127.0.0.1 until Enter or Ctrl+C.
using System;
using System.Threading;

namespace CarrierServers
{
    static class Program
    {
        static void Main(string[] args)
        {
            int http = args.Length > 0 ? int.Parse(args[0]) : 18090;
            int https = args.Length > 1 ? int.Parse(args[1]) : 18453;
            using (var host = new CarrierHost(http, https))
            {
                Console.WriteLine("Carrier stand-ins: http://127.0.0.1:" + host.HttpPort + " (DPD, Austrian Post, ChannelGuru), https://127.0.0.1:" + host.HttpsPort + " (DHL)");
                var stop = new ManualResetEvent(false);
                Console.CancelKeyPress += (s, e) => { e.Cancel = true; stop.Set(); };
                new Thread(() => { if (Console.ReadLine() != null) stop.Set(); }) { IsBackground = true }.Start();
                stop.WaitOne();
            }
        }
    }
}
