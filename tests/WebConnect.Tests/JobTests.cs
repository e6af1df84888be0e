// The jobs of webconnect, each run as a user would under Xvfb against the content service replacement.
using System;
using System.IO;
using System.IO.Compression;
using System.Linq;
using System.Xml.Linq;
using Xunit;

namespace WebConnect.Tests
{
    public class JobTests : IClassFixture<Server>
    {
        const string Rect = "3f2b8c1e-6d4a-4e0b-9a57-1c2d3e4f5a61", Hanger = "c4d5e6f7-1a2b-4c3d-8e4f-5a6b7c8d9e03";
        readonly Server server;

        public JobTests(Server server) { this.server = server; }

        static string[] Names(Run run) { return run.Lines("ITEM").Select(i => i.Split('|')[0]).ToArray(); }

        [Fact]
        public void StartWithoutArgumentsSaysMissingParameters()
        {
            var run = server.Start("");
            Assert.Equal(new[] { "Error: Missing Parameters" }, run.Lines("MSG"));
            Assert.Contains("EXIT", run.Output);
            Assert.Empty(run.Files());
        }

        [Fact]
        public void StartWithoutXmlArgumentSaysIncorrectParameters()
        {
            var run = server.Start("-metric");
            Assert.Equal(new[] { "Error: Incorrect Parameters" }, run.Lines("MSG"));
            Assert.Empty(run.Files());
        }

        [Fact]
        public void LoadShowsKeywordsManufacturersAndLatestResultsWithCachedImages()
        {
            var run = server.Start("-xml=import.xml -metric", "report", "close");
            Assert.Equal("Displaying Latest Available Content", run.Lines("CAPTION").Single());
            Assert.Equal("True", run.Lines("SEARCH").Single());
            Assert.Equal("<Any>|Contoso Air|Fabrikam Electrical|Northwind Ducting", run.Lines("MAKERS").Single());
            Assert.Contains("spiral", run.Lines("KEYWORDS").Single().Split('|'));
            Assert.Equal(new[] { "Rectangular Duct Fittings", "Spiral Duct Fittings", "Cable Tray Fittings", "Pipe Hanger Service", "Round Duct Templates" }, Names(run));
            string[] first = run.Lines("ITEM")[0].Split('|');
            Assert.Equal(new[] { "Northwind Ducting", "Templates", "Metric", "2", "2024-06-12", Rect }, first.Skip(1).Take(6));
            Assert.Equal(run.PathOf("WebconnectImages") + "//rect-duct-fittings.png", first[7]);
            Assert.Equal(new[] { "True", "90x60" }, first.Skip(8));
            Assert.Equal(5, Directory.GetFiles(run.PathOf("WebconnectImages")).Length);
        }

        [Fact]
        public void SearchByKeywordsFindsThePluralsSingular()
        {
            var run = server.Start("-xml=import.xml", "text:ducts", "click:btnSearch", "report", "close");
            Assert.Equal("Your search returned 3 results", run.Lines("CAPTION").Single());
            Assert.Equal(new[] { "Rectangular Duct Fittings", "Round Duct Templates", "Spiral Duct Fittings" }, Names(run));
        }

        [Fact]
        public void SearchFiltersByManufacturerModelTypeAndUnits()
        {
            var run = server.Start("-xml=import.xml",
                "maker:Contoso Air", "click:btnSearch", "report",
                "check:rdbLevel3", "click:btnSearch", "report",
                "maker:<Any>", "check:rdbAll", "check:rbUnitsImperial", "click:btnSearch", "report", "close");
            Assert.Equal(new[] { "Your search returned 2 results", "Your search returned 1 result", "Your search returned 2 results" }, run.Lines("CAPTION"));
            Assert.Equal(new[] { "Pipe Hanger Service", "Spiral Duct Fittings", "Pipe Hanger Service", "Round Duct Templates", "Spiral Duct Fittings" }, Names(run));
        }

        [Fact]
        public void SearchWithNoHitsStartedByEnterTellsTheUser()
        {
            var run = server.Start("-xml=import.xml", "text:zzz", "enter", "report", "close");
            Assert.Equal(new[] { "Information: Your Search Returned no Results" }, run.Lines("MSG"));
            Assert.Equal("Your search returned 0 results", run.Lines("CAPTION").Single());
            Assert.Empty(run.Lines("ITEM"));
        }

        [Fact]
        public void MetricConfigurationAddsMetricContentOnceAndRefusesImperial()
        {
            var run = server.Start("-xml=import.xml -metric", "item:1:btntsAdd", "item:0:btntsAdd", "item:0:btntsAdd", "item:2:btntsAdd", "report", "close");
            Assert.Equal(new[] { "Invalid Operation: Download Imperial Content to Metric Configuration", "Information: The Content Entry is Already in the List" }, run.Lines("MSG"));
            Assert.Equal("Rectangular Duct Fittings|Cable Tray Fittings", run.Lines("LIST").Single());
        }

        [Fact]
        public void ImperialConfigurationRefusesMetricContent()
        {
            var run = server.Start("-xml=import.xml", "item:0:btntsAdd", "item:1:btntsAdd", "report", "close");
            Assert.Equal(new[] { "Invalid Operation: Download Metric Content to Imperial Configuration" }, run.Lines("MSG"));
            Assert.Equal("Spiral Duct Fittings", run.Lines("LIST").Single());
        }

        [Fact]
        public void ViewNotesOpensTheNotesFormOrSaysThereAreNone()
        {
            var run = server.Start("-xml=import.xml", "item:0:btntsViewNotes", "item:4:btntsViewNotes", "close");
            Assert.Equal(new[] { "Rectangular Duct Fittings" }, run.Lines("NOTES"));
            Assert.Equal(new[] { "Info: No Notes to View" }, run.Lines("MSG"));
        }

        [Fact]
        public void DownloadListEntryCanBeViewedAndDeleted()
        {
            var run = server.Start("-xml=import.xml -metric", "item:0:btntsAdd", "item:2:btntsAdd",
                "select:0", "menu:GoToModelEntryToolStripMenuItem", "report", "click:btnBack", "report",
                "menu:DeleteEntryFromListToolStripMenuItem", "report", "close");
            Assert.Equal("Viewing Download Entry: Rectangular Duct Fittings", run.Lines("CAPTION")[0]);
            Assert.Equal(new[] { "True", "False", "False" }, run.Lines("BACK"));
            Assert.Equal(1 + 5 + 5, Names(run).Length);
            Assert.Equal("Rectangular Duct Fittings", Names(run)[0]);
            Assert.Equal("Cable Tray Fittings", run.Lines("LIST")[2]);
        }

        [Fact]
        public void DownloadFetchesRecordsUnpacksWritesTheImportXmlAndCloses()
        {
            var run = server.Start("-xml=import.xml -metric", "item:0:btntsAdd", "item:3:btntsAdd", "click:btnDownload");
            Assert.Contains("EXIT", run.Output);
            Assert.Empty(run.Lines("MSG"));
            foreach (string f in new[] { "rect-duct-fittings.iez", "rect-duct-fittings.png", "rect-duct-prices.txt", "rect-duct-update.txt", "pipe-hanger.ITM", "pipe-hanger.png" })
                Assert.True(File.Exists(run.PathOf(f)), f);
            Assert.False(Directory.Exists(run.PathOf("TempIEZ")));
            Assert.Contains(server.Downloads(), l => l.Contains(Rect));
            Assert.Contains(server.Downloads(), l => l.Contains(Hanger));

            var objects = XDocument.Load(run.PathOf("import.xml")).Root.Elements("object").ToList();
            Assert.Equal(objects.Count, objects.Select(o => (string)o.Attribute("id")).Distinct().Count());
            Assert.All(objects, o => Assert.Equal("Download Complete", (string)o.Attribute("status")));
            var items = objects.Where(o => ((string)o.Element("file")).EndsWith(".ITM") && (string)o.Attribute("description") != "Pipe Hanger Service").ToList();
            Assert.Equal(new[] { "Radius Bend", "Straight" }, items.Select(o => (string)o.Attribute("description")).OrderBy(d => d));
            Assert.All(items, o =>
            {
                Assert.Equal("Ductwork/Rectangular", (string)o.Attribute("path"));
                Assert.True(File.Exists(run.PathOf((string)o.Element("file"))));
                Assert.Equal("rect-duct-update.txt", (string)o.Elements("file").Single(f => (string)f.Attribute("type") == "produpdate"));
            });
            var rect = objects.Single(o => (string)o.Attribute("description") == "Rectangular Duct Fittings");
            Assert.Equal(new[] { "object:rect-duct-fittings.iez", "image:rect-duct-fittings.png", "doc:rect-duct-update.txt", "pricelist:rect-duct-prices.txt" },
                rect.Elements("file").Select(f => (string)f.Attribute("type") + ":" + f.Value));
            Assert.Equal("Pipework/Supports", (string)objects.Single(o => (string)o.Attribute("description") == "Pipe Hanger Service").Attribute("path"));
        }

        [Fact]
        public void ModelWhoseFileIsMissingIsWrittenAsFailed()
        {
            string copy = Path.Combine(Path.GetTempPath(), "webconnect-catalogue-" + Guid.NewGuid());
            foreach (string f in Directory.GetFiles(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "catalogue"), "*", SearchOption.AllDirectories))
            {
                string target = copy + f.Substring(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "catalogue").Length);
                Directory.CreateDirectory(Path.GetDirectoryName(target));
                File.Copy(f, target);
            }
            File.Delete(Path.Combine(copy, "files", "Models", "Level2", "cable-tray.iez"));
            try
            {
                using (var other = new Server(copy))
                {
                    var run = other.Start("-xml=import.xml -metric", "item:2:btntsAdd", "item:3:btntsAdd", "click:btnDownload");
                    var objects = XDocument.Load(run.PathOf("import.xml")).Root.Elements("object").ToList();
                    Assert.Equal(new[] { "Cable Tray Fittings:Download Failed:", "Pipe Hanger Service:Download Complete:Pipework/Supports" },
                        objects.Select(o => o.Attribute("description").Value + ":" + o.Attribute("status").Value + ":" + (string)o.Attribute("path")));
                    Assert.Single(other.Downloads());
                }
            }
            finally { Directory.Delete(copy, true); }
        }

        [Fact]
        public void CreatedPackageInstallsIntoAnotherExchangeFolder()
        {
            string ipk = Path.Combine(Path.GetTempPath(), "webconnect-" + Guid.NewGuid() + ".ipk");
            try
            {
                var created = server.Start("-xml=import.xml -metric", "item:0:btntsAdd", "item:3:btntsAdd", "file:" + ipk, "click:btnCreatePackage", "report", "close");
                Assert.Equal(new[] { "Success: Package Created Successfully" }, created.Lines("MSG"));
                Assert.Equal("", created.Lines("LIST").Single());
                Assert.DoesNotContain(Directory.GetDirectories(created.Folder), d => !d.EndsWith("WebconnectImages"));
                using (var zip = ZipFile.OpenRead(ipk))
                    Assert.Subset(zip.Entries.Select(e => e.Name).ToHashSet(), new[] { "import.xml", "rect-duct-fittings.iez", "pipe-hanger.ITM", "rect-duct-prices.txt" }.ToHashSet());

                var installed = server.Start("-xml=package.xml", "file:" + ipk, "click:btnInstallPackage");
                Assert.Contains("EXIT", installed.Output);
                Assert.Equal(4, XDocument.Load(installed.PathOf("package.xml")).Root.Elements("object").Count());
                Assert.True(File.Exists(installed.PathOf("rect-duct-fittings.iez")));
                Assert.DoesNotContain(Directory.GetDirectories(installed.Folder), d => !d.EndsWith("WebconnectImages"));
            }
            finally { File.Delete(ipk); }
        }

        [Fact]
        public void CloseWithoutDownloadWritesTheAbortedXml()
        {
            var run = server.Start("-metric -xml=aborted.xml", "click:btnDownload", "close");
            Assert.Equal(new[] { "No Selection: No Content Selected for Download" }, run.Lines("MSG"));
            var only = XDocument.Load(run.PathOf("aborted.xml")).Root.Elements().Single();
            Assert.Equal("object Download1 aborted", only.Name + " " + only.Attribute("id").Value + " " + only.Attribute("status").Value);
        }

        [Fact]
        public void WithoutTheServiceTheContentFeaturesAreDisabled()
        {
            var probe = new System.Net.Sockets.TcpListener(System.Net.IPAddress.Loopback, 0);
            probe.Start();
            int closed = ((System.Net.IPEndPoint)probe.LocalEndpoint).Port;
            probe.Stop();
            var run = Run.Start(closed, "-xml=import.xml", "report", "close");
            Assert.Equal("Content download features require an active internet connection", run.Lines("CAPTION").Single());
            Assert.Equal("False", run.Lines("SEARCH").Single());
        }
    }
}
