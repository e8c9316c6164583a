// Stand-in of the AI cloud: starts CloudService on 127.0.0.1 until Ctrl+C.
using System;
using System.IO;
using System.Threading;
using Newtonsoft.Json.Linq;

namespace CloudServer
{
    public static class Program
    {
        // CloudServer.exe [port [seed.json [sysid syskey]]]: listens on http://127.0.0.1:port/api/
        // (default 5024) with the customers of seed.json (see CloudService.Load).
        public static void Main(string[] args)
        {
            var service = new CloudService(args.Length > 0 ? int.Parse(args[0]) : 5024, args.Length > 3 ? args[2] : "YOUR_SYS_ID", args.Length > 3 ? args[3] : "YOUR_SYS_KEY");
            if (args.Length > 1)
                service.Load(JObject.Parse(File.ReadAllText(args[1])));
            service.Start();
            Console.WriteLine("Cloud stand-in on " + service.Url);
            Thread.Sleep(Timeout.Infinite);
        }
    }
}
