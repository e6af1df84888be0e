// Test helpers: the content service replacement on a free 127.0.0.1 port, and one run of webconnect under the Driver.
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using ContentServer;

namespace WebConnect.Tests
{
    public sealed class Server : IDisposable
    {
        static readonly string Bin = AppDomain.CurrentDomain.BaseDirectory;
        readonly ContentService service;

        public Server() : this(Path.Combine(Bin, "catalogue")) { }

        internal Server(string catalogue)
        {
            var probe = new TcpListener(IPAddress.Loopback, 0);
            probe.Start();
            Port = ((IPEndPoint)probe.LocalEndpoint).Port;
            probe.Stop();
            DownloadLog = Path.Combine(Path.GetTempPath(), "webconnect-downloads-" + Guid.NewGuid() + ".log");
            service = new ContentService(catalogue, DownloadLog);
            service.Start(Port);
        }

        public int Port { get; }
        public string DownloadLog { get; }

        public string[] Downloads() { return File.Exists(DownloadLog) ? File.ReadAllLines(DownloadLog) : new string[0]; }

        // Runs webconnect with the given arguments in a new exchange folder, the driver doing the steps; port 0 means no server.
        public Run Start(string arguments, params string[] steps) { return Run.Start(Port, arguments, steps); }

        public void Dispose()
        {
            service.Stop();
            File.Delete(DownloadLog);
            foreach (string folder in Run.Folders) if (Directory.Exists(folder)) Directory.Delete(folder, true);
        }
    }

    public sealed class Run
    {
        internal static readonly List<string> Folders = new List<string>();

        public string Folder { get; private set; }
        public List<string> Output { get; } = new List<string>();

        public static Run Start(int port, string arguments, params string[] steps)
        {
            string bin = AppDomain.CurrentDomain.BaseDirectory;
            var run = new Run { Folder = Path.Combine(Path.GetTempPath(), "webconnect-" + Guid.NewGuid()) };
            Directory.CreateDirectory(run.Folder);
            Folders.Add(run.Folder);
            string config = Path.Combine(run.Folder, "..", Path.GetFileName(run.Folder) + ".config");
            File.WriteAllText(config, File.ReadAllText(Path.Combine(bin, "webconnect.exe.config")).Replace("127.0.0.1:8731", "127.0.0.1:" + port));
            var start = new ProcessStartInfo("mono", "\"" + Path.Combine(bin, "WebConnect.Tests.exe") + "\" " + arguments)
            {
                WorkingDirectory = run.Folder, UseShellExecute = false, RedirectStandardOutput = true, RedirectStandardError = true
            };
            start.EnvironmentVariables["MONO_IOMAP"] = "all";
            start.EnvironmentVariables["WC_CONFIG"] = config;
            start.EnvironmentVariables["WC_STEPS"] = string.Join(";", steps);
            using (var p = new Process { StartInfo = start })
            {
                p.OutputDataReceived += (s, e) => { if (e.Data != null) lock (run.Output) run.Output.Add(e.Data); };
                p.Start();
                p.BeginOutputReadLine();
                p.StandardError.ReadToEndAsync();
                if (!p.WaitForExit(120000)) { p.Kill(); throw new TimeoutException("webconnect did not finish: " + string.Join("\n", run.Output)); }
                p.WaitForExit();
            }
            File.Delete(config);
            return run;
        }

        public string[] Lines(string kind) { return Output.Where(l => l.StartsWith(kind + " ")).Select(l => l.Substring(kind.Length + 1)).ToArray(); }

        public string PathOf(string name) { return Path.Combine(Folder, name); }

        public string[] Files() { return Directory.GetFiles(Folder).Select(Path.GetFileName).OrderBy(n => n).ToArray(); }
    }
}
