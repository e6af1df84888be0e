extern alias RevitHost;
using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using StandInHost;
using Xunit;

namespace RVTFabExchange.Tests
{
    /// <summary>
    /// Runs a step with the modal windows it opens answered by the host stand-in's Answerer, a line each (see the
    /// README), and fails unless each line answered a window and none was left over; look sees each window as it is asked.
    /// </summary>
    public static class Answers
    {
        public static T Run<T>(Func<T> step, params string[] lines) => Run(step, null, lines);

        public static T Run<T>(Func<T> step, Action<Form> look, params string[] lines)
        {
            var log = new StringWriter();
            T result;
            using (RevitHost::StandInHost.Answerer.Start(new Script(lines, look), log))
                result = step();
            Assert.True(log.ToString().Count(c => c == '\n') == lines.Length, "Answered:\n" + log);
            return result;
        }

        public static T Find<T>(Form f, string name) where T : Control => f.Controls.Find(name, true).OfType<T>().FirstOrDefault();

        sealed class Script : StringReader
        {
            readonly Action<Form> look;
            public Script(string[] lines, Action<Form> look) : base(string.Join("\n", lines)) { this.look = look; }

            public override string ReadLine()
            {
                look?.Invoke(System.Windows.Forms.Application.OpenForms.Cast<Form>().Last(f => f.Modal && f.Visible));
                return base.ReadLine();
            }
        }
    }

    /// <summary>Files of the repository the tests use, found from the test assembly's folder.</summary>
    public static class Repo
    {
        public static string Bin => Path.GetDirectoryName(new Uri(typeof(Repo).Assembly.CodeBase).LocalPath);
        public static string Root
        {
            get
            {
                string d = Bin;
                while (!Directory.Exists(Path.Combine(d, "stubs", "RevitAPI"))) d = Path.GetDirectoryName(d);
                return d;
            }
        }
        public static string Samples => Path.Combine(Root, "stubs", "RevitAPI", "Host", "sample");
        public static string Manifest => Path.Combine(Bin, "RVTFabExchange.addin");

        public static string TempDir()
        {
            string dir = Path.Combine(Path.GetTempPath(), "rvtimp-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(dir);
            return dir;
        }

        public static Session Start(string model, StringWriter log)
        {
            var s = new Session(log);
            s.SetLibraryPath("Library", Samples);
            s.Start(Manifest);
            s.Open(model);
            return s;
        }
    }
}
