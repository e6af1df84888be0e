// Starts the local replacement of the content web service: ContentServer.exe [port] [catalogue folder] [download log].
using System;
using System.IO;
using System.Threading;

namespace ContentServer
{
    static class Program
    {
        static void Main(string[] args)
        {
            int port = args.Length > 0 ? int.Parse(args[0]) : 8731;
            string catalogue = args.Length > 1 ? args[1] : Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "catalogue");
            string log = args.Length > 2 ? args[2] : "downloads.log";
            new ContentService(catalogue, Path.GetFullPath(log)).Start(port);
            Console.WriteLine("Content service replacement on http://127.0.0.1:" + port + "/, downloads recorded in " + Path.GetFullPath(log));
            Thread.Sleep(Timeout.Infinite);
        }
    }
}
