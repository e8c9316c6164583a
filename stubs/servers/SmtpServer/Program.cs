// Stands in for an SMTP server: starts SmtpHost by hand.
using System;
using System.Threading;

namespace SmtpServer
{
    public static class Program
    {
        // SmtpServer.exe [port [folder]]: listens on 127.0.0.1:port (default 2525) and writes each
        // mail it receives into folder (default: none) as mailN.eml; Ctrl+C stops it.
        public static void Main(string[] args)
        {
            SmtpHost host = new SmtpHost(args.Length > 0 ? int.Parse(args[0]) : 2525, args.Length > 1 ? args[1] : null);
            Console.WriteLine("SMTP server on 127.0.0.1:" + host.Port);
            Thread.Sleep(Timeout.Infinite);
        }
    }
}
