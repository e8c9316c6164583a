// Stand-in SMTP server: starts SmtpServer on 127.0.0.1 until Enter or Ctrl+C.
using System;
using System.IO;
using System.Security.Cryptography.X509Certificates;
using System.Threading;

namespace MailServer
{
    static class Program
    {
        // MailServer.exe [port [user password]]: listens on 127.0.0.1:port (default 2525), offers
        // STARTTLS with loopback.pfx and writes each mail it takes as <n>.eml into the current folder.
        static void Main(string[] args)
        {
            var cert = new X509Certificate2(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "loopback.pfx"), "loopback");
            using (var server = new SmtpServer(args.Length > 0 ? int.Parse(args[0]) : 2525, cert, args.Length > 2 ? args[1] : null, args.Length > 2 ? args[2] : null))
            {
                server.Received += m => File.WriteAllText(server.Count + ".eml", m.Data);
                Console.WriteLine("SMTP stand-in on 127.0.0.1:" + server.Port);
                var stop = new ManualResetEvent(false);
                Console.CancelKeyPress += (s, e) => { e.Cancel = true; stop.Set(); };
                new Thread(() => { if (Console.ReadLine() != null) stop.Set(); }) { IsBackground = true }.Start();
                stop.WaitOne();
            }
        }
    }
}
