using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Xml.Linq;
using Autodesk.Revit.DB;
using Autodesk.Revit.UI;
using StandInHost;
using Xunit;

namespace RVTFabExchange.Tests
{
    /// <summary>Out (ExportCmd) run from the ribbon as a user would, its save dialog answered.</summary>
    [Collection("Session")]
    public class ExportTests
    {
        /// <summary>
        /// A model name resolved under Repo.Samples.
        /// </summary>
        const string Sample = "sample.model";

        /// <summary>
        /// With no lines, model is a rooted path or a name under the samples folder. With lines,
        /// the model is written to a fresh temp folder first. Each "family " reference is prefixed
        /// with the samples folder, so "family air-handler.rfa" still finds its file there.
        /// </summary>
        static Session Start(string model, params string[] lines)
        {
            if (lines.Length > 0)
            {
                model = Path.Combine(Repo.TempDir(), model);
                File.WriteAllLines(model, lines.Select(l => l.Replace("family ", "family " + Repo.Samples + "/")));
            }
            return Repo.Start(Path.IsPathRooted(model) ? model : Path.Combine(Repo.Samples, model), new StringWriter());
        }

        /// <summary>
        /// The selection is set before the press, so the command acts on exactly these labels.
        /// </summary>
        static Result Store(Session s, string button, params string[] ids)
        {
            s.Select(ids);
            return s.Press(button);
        }

        static Result Out(Session s, string rif)
        {
            // No earlier file seeds the dialog.
            RVTFabExchange.Application.SetLastUsedRIFFile("");
            // A null rif becomes an empty answer, which leaves the dialog unanswered with a name.
            // The cancel test expects Cancelled from that.
            return Answers.Run(() => s.Press("Out"), rif ?? "");
        }

        /// <summary>The .RIF as plain XML, its tags named by the add-in's tag table.</summary>
        static XElement Read(string rif)
        {
            // The wrapper reads the binary from this path and then writes XML over it. Working on
            // a copy keeps the .RIF itself intact.
            string xml = rif + ".xml";
            File.Copy(rif, xml, true);
            var w = new bXMLManaged.bXMLWrapper(xml, 36);
            // InitTagArray is reached by reflection and must run before ReadBinary, so that the
            // tags come out with names.
            typeof(ImportCmd).Assembly.GetType("RVTFabExchange.bXmlUtils").GetMethod("InitTagArray").Invoke(null, new object[] { w });
            w.bXMLFile_ReadBinary();
            w.bXMLFile_WriteXML();
            return XDocument.Load(xml).Root.Element("objects");
        }

        /// <summary>
        /// Single throws unless exactly one object carries the element's UniqueId as its GUID.
        /// </summary>
        static XElement Object(XElement objects, Session s, string label) =>
            objects.Elements("object").Single(o => (string)o.Attribute("GUID") == s.Find(label).UniqueId);

        /// <summary>
        /// Splits a space-separated list of numbers. double.Parse uses the thread's current
        /// culture.
        /// </summary>
        static double[] Reals(XElement e) => e.Value.Split(' ').Select(double.Parse).ToArray();

        [Fact]
        public void OutWritesTheStoredElementsAndImportsReaderReadsThemBack()
        {
            string rif = Path.Combine(Repo.TempDir(), "out.RIF");
            var s = Start(Sample);
            Store(s, "Store Design Line Elements", "all");
            Store(s, "Store Graphics Elements", "ahu", "t1");
            Assert.Equal(Result.Succeeded, Out(s, rif));

            var objects = Read(rif);
            Assert.Equal(15, objects.Elements("object").Count());
            var d1 = Object(objects, s, "d1");
            Assert.Equal("Round Duct", (string)d1.Element("name"));
            Assert.Equal("SupplyAir_AHU-1 Supply", (string)d1.Element("services").Element("service"));
            Assert.Equal("Outside", (string)d1.Element("insulation").Element("type"));
            Assert.Equal(1.0, (double)d1.Element("insulation").Element("gauge"), 3);
            Assert.Equal("Level 1", (string)d1.Element("section").Element("name"));
            // The matrix holds sixteen values. Its last four are the position in inches, here (24,
            // 0, 12), followed by 1.
            Assert.Equal(new double[] { 1, 0, 0, 0, 0, 1, 0, 0, 0, 0, -1, 0, 24, 0, 12, 1 }, Reals(d1.Element("matrix")));
            Assert.Equal(2, d1.Element("connectors").Elements("connector").Count());
            var rect = Object(objects, s, "d3");
            Assert.Equal(new[] { "Inside", "0.5" }, rect.Element("insulation").Elements().Select(e => e.Value));
            Assert.Equal("Level 2", (string)rect.Element("section").Element("name"));
            Assert.Equal("Air Handler_Small", (string)Object(objects, s, "ahu").Element("name"));
            Assert.Equal(new double[] { 1, 0, 0, 0, 0, 1, 0, 0, 0, 0, 1, 0, 12, 0, 0, 1 }, Reals(Object(objects, s, "ahu").Element("matrix")));
            Assert.Equal(4, Object(objects, s, "f1").Element("vertices").Elements("XYZ").Count());
            Assert.Equal("Round FlexDuct", (string)Object(objects, s, "f1").Element("name"));
            Assert.Equal("FlexPipe", (string)Object(objects, s, "fp1").Element("name"));
            Assert.Equal("DomesticColdWater_DCW", (string)Object(objects, s, "p1").Element("services").Element("service"));

            // Meshes only for the graphics set: the air handler's box is 6 faces, 12 triangles.
            Assert.Equal(new[] { "ahu", "t1" }, new[] { "ahu", "t1", "d1", "e1" }.Where(l => Object(objects, s, l).Element("geometry") != null));
            var shell = Object(objects, s, "ahu").Element("geometry").Element("shell");
            Assert.Equal(12, shell.Element("indices").Elements("TRI").Count());
            // Every triangle index must name an existing vertex of the shell.
            Assert.All(shell.Element("indices").Elements("TRI").SelectMany(Reals), i => Assert.InRange(i, 0, shell.Element("vertices").Elements("XYZ").Count() - 1));

            // A successful export empties both sets and switches their buttons off.
            Assert.True(RVTFabExchange.Application.DesignLineElements.IsEmpty && RVTFabExchange.Application.GraphicsElements.IsEmpty);
            // The export button goes off along with the emptied sets.
            Assert.False(RVTFabExchange.Application.ExportButton.Enabled);
            s.Shutdown();

            // ImportCmd's reader finds every item with its dimensions.
            ImportCmd.ImpServiceSystem = new Import.MappingServiceSystem();
            Type type = typeof(ImportCmd).Assembly.GetType("RVTFabExchange.Import.RIFReader");
            object reader = Activator.CreateInstance(type, rif);
            Assert.True((bool)type.GetMethod("ReadMappings").Invoke(reader, null));
            var items = ((List<Import.ImpItem>)type.GetProperty("ImpFamilyItemMapping").GetValue(reader)).ToDictionary(i => i.Name);
            // The reader's item names must be exactly the distinct object names in the file.
            Assert.Equal(objects.Elements("object").Select(o => (string)o.Element("name")).Distinct().OrderBy(n => n), items.Keys.OrderBy(n => n));
            Assert.Equal(new[] { "n/a", "Diameter", "Length" }, items["Round Duct"].ItemDimensions.Select(d => d.Name));
        }

        [Fact]
        public void CancelledDialogWritesNothingAndKeepsTheSets()
        {
            string rif = Path.Combine(Repo.TempDir(), "none.RIF");
            var s = Start(Sample);
            Store(s, "Store Design Line Elements", "d1");
            // With no file name the result is Cancelled. No file is written, the button stays on
            // and d1 stays stored.
            Assert.Equal(Result.Cancelled, Out(s, null));
            Assert.False(File.Exists(rif));
            Assert.True(RVTFabExchange.Application.ExportButton.Enabled);
            Assert.Single(RVTFabExchange.Application.DesignLineElements.Cast<Element>());
            s.Shutdown();
        }

        [Fact]
        public void AnotherExtensionWritesOneTextLinePerElement()
        {
            string txt = Path.Combine(Repo.TempDir(), "out.txt");
            var s = Start(Sample);
            Store(s, "Store Design Line Elements", "ahu", "d3");
            Assert.Equal(Result.Succeeded, Out(s, txt));
            // Each line is name, type, Standard, then a count that matches the connector groups
            // that follow: one for the air handler, two for the duct. Each group gives shape,
            // size, origin, direction and a second vector, each vector in parentheses.
            Assert.Equal(new[] { "Air Handler,Small,Standard,1,Round,12x12,(24,0,12),(1,0,0),(0,1,0)",
                "Rectangular Duct,,Standard,2,Rectangular,18x9,(0,72,108),(-1,0,0),(0,1,0),Rectangular,18x9,(96,72,108),(1,0,0),(0,1,0)" },
                File.ReadAllLines(txt));
            s.Shutdown();
        }

        [Fact]
        public void TextLineKeepsItsDecimalPointsWhereTheCultureWritesCommas()
        {
            string txt = Path.Combine(Repo.TempDir(), "de.txt");
            // A metric model: 2 ft becomes 609.6 and a 1 ft diameter becomes 304.8x304.8. The
            // culture changes only around Out and is restored in finally, so the rest of the test
            // keeps the original culture.
            var s = Start("de.model", "units metric", "duct d1 \"Round Duct\" 2,0,1 6,0,1 Diameter=1");
            Store(s, "Store Design Line Elements", "d1");
            var culture = System.Threading.Thread.CurrentThread.CurrentCulture;
            System.Threading.Thread.CurrentThread.CurrentCulture = new System.Globalization.CultureInfo("de-DE");
            try { Assert.Equal(Result.Succeeded, Out(s, txt)); }
            finally { System.Threading.Thread.CurrentThread.CurrentCulture = culture; }
            Assert.StartsWith("Round Duct,,Standard,2,Round,304.8x304.8,(609.6,0,304.8),", File.ReadAllLines(txt).Single());
            s.Shutdown();
        }

        [Fact]
        public void AnInstanceWithoutGeometryIsWrittenWithoutAMatrix()
        {
            string dir = Repo.TempDir(), rif = Path.Combine(dir, "g.RIF");
            // The Marker family has a symbol but no geometry lines. Its instance is named
            // family_symbol and is expected to carry no matrix.
            File.WriteAllLines(Path.Combine(dir, "marker.rfa"), new[] { "family \"Marker\"", "symbol \"Standard\"" });
            File.WriteAllLines(Path.Combine(dir, "g.model"), new[] { "family marker.rfa", "instance m1 \"Marker\" \"Standard\" 1,0,0",
                "duct d1 \"Round Duct\" 2,0,1 6,0,1 Diameter=1" });
            var s = Start(Path.Combine(dir, "g.model"));
            Store(s, "Store Design Line Elements", "m1", "d1");
            Assert.Equal(Result.Succeeded, Out(s, rif));
            var objects = Read(rif);
            Assert.Equal("Marker_Standard", (string)Object(objects, s, "m1").Element("name"));
            Assert.Null(Object(objects, s, "m1").Element("matrix"));
            Assert.NotNull(Object(objects, s, "d1").Element("matrix"));
            s.Shutdown();
        }

        [Fact]
        public void ConnectorsCarryShapeSizeServiceAndSource()
        {
            string rif = Path.Combine(Repo.TempDir(), "c.RIF");
            var s = Start(Sample);
            Store(s, "Store Design Line Elements", "ahu", "d1", "d3", "tee1");
            Out(s, rif);
            var objects = Read(rif);
            var outlet = Object(objects, s, "ahu").Element("connectors").Element("connector");
            Assert.Equal("true", (string)outlet.Element("source"));
            Assert.Equal("SupplyAir_AHU-1 Supply", (string)outlet.Element("service"));
            // The outlet's origin is the air handler's position seen in its matrix in the first
            // test.
            Assert.Equal(new double[] { 24, 0, 12 }, Reals(outlet.Element("origin")));
            Assert.Equal(new double[] { 1, 0, 0 }, Reals(outlet.Element("norm")));

            // The duct's first connector meets the outlet (the connection), facing it, and is no source.
            var first = Object(objects, s, "d1").Element("connectors").Element("connector");
            Assert.Equal("false", (string)first.Element("source"));
            Assert.Equal(Reals(outlet.Element("origin")), Reals(first.Element("origin")));
            // Facing the outlet means the duct's normal is the outlet's normal reversed.
            Assert.Equal(new double[] { -1, 0, 0 }, Reals(first.Element("norm")));
            Assert.Equal(new[] { "Round", "12", "12" }, new[] { "shape", "width", "height" }.Select(t => (string)first.Element(t)));

            var rect = Object(objects, s, "d3").Element("connectors").Element("connector");
            Assert.Equal(new[] { "Rectangular", "18", "9" }, new[] { "shape", "width", "height" }.Select(t => (string)rect.Element(t)));
            Assert.Equal(3, Object(objects, s, "tee1").Element("connectors").Elements().Count());
            // d3 is expected to carry the service Undefined.
            Assert.Equal("Undefined", (string)Object(objects, s, "d3").Element("services").Element("service"));
            s.Shutdown();
        }

        [Fact]
        public void AnInstanceInSeveralSystemsGetsTheConnectedOnesService()
        {
            string dir = Repo.TempDir(), rif = Path.Combine(dir, "s.RIF");
            // Connector 0 supplies and connector 1 returns, and only connector 1 is connected, to
            // r1. The instance takes the connected one's service, written as system type and
            // system name joined by an underscore, while each connector keeps its own.
            File.WriteAllLines(Path.Combine(dir, "fan.rfa"), new[] { "family \"Fan Coil\"", "category \"Mechanical Equipment\"",
                "connector Hvac Round 1,0,1 1,0,0 diameter=1 flow=Out system=SupplyAir", "connector Hvac Round -1,0,1 -1,0,0 diameter=1 flow=In system=ReturnAir",
                "symbol \"Standard\"" });
            File.WriteAllLines(Path.Combine(dir, "s.model"), new[] { "family fan.rfa", "instance fc \"Fan Coil\" \"Standard\" 0,0,0",
                "duct r1 \"Round Duct\" -1,0,1 -5,0,1 Diameter=1", "connect fc:1 r1:0",
                "system s1 mechanical SupplyAir fc:0 name=Supply", "system s2 mechanical ReturnAir fc:1 name=Return" });
            var s = Start(Path.Combine(dir, "s.model"));
            Store(s, "Store Design Line Elements", "fc");
            Out(s, rif);
            var fc = Object(Read(rif), s, "fc");
            Assert.Equal("ReturnAir_Return", (string)fc.Element("services").Element("service"));
            Assert.Equal(new[] { "SupplyAir_Supply", "ReturnAir_Return" }, fc.Element("connectors").Elements().Select(c => (string)c.Element("service")));
            s.Shutdown();
        }

        [Fact]
        public void OnlyWantedDoubleParametersAreWrittenScaledByTheirType()
        {
            string rif = Path.Combine(Repo.TempDir(), "p.RIF");
            var s = Start(Sample);
            Store(s, "Store Design Line Elements", "ahu", "d1", "e1");
            Out(s, rif);
            var objects = Read(rif);
            // ToDictionary would throw if an object repeated a property name.
            Func<string, Dictionary<string, double>> props = l => Object(objects, s, l).Element("properties").Elements("property")
                .ToDictionary(p => (string)p.Attribute("name"), p => (double)p);
            // Insulation Thickness (insulation group) stays out; length in inches, angle in degrees, number as is.
            Assert.Equal(new[] { "Diameter", "Length" }, props("d1").Keys);
            // The duct's length is 48 in inches.
            Assert.Equal(48, props("d1")["Length"], 6);
            Assert.Equal(90, props("e1")["Angle"], 4);
            Assert.Equal(new Dictionary<string, double> { { "Outlet Diameter", 12 }, { "Fan Power", 5.5 } }, props("ahu"));
            s.Shutdown();
        }

        [Theory]
        [InlineData("imperial", 12.0)]
        [InlineData("metric", 304.8)]
        public void LengthsAreInInchesOrMillimetresByTheModelsUnits(string units, double perFoot)
        {
            string rif = Path.Combine(Repo.TempDir(), "u.RIF");
            var s = Start("u.model", "units " + units, "family air-handler.rfa", "instance ahu \"Air Handler\" \"Small\" 1,0,0",
                "duct d1 \"Round Duct\" 2,0,1 6,0,1 Diameter=1");
            Store(s, "Store Design Line Elements", "all");
            Out(s, rif);
            var objects = Read(rif);
            var c = Object(objects, s, "d1").Element("connectors").Element("connector");
            Assert.Equal(new[] { 2 * perFoot, 0, perFoot }, Reals(c.Element("origin")).Select(v => Math.Round(v, 6)));
            Assert.Equal(perFoot, (double)c.Element("width"), 6);
            Assert.Equal(4 * perFoot, (double)Object(objects, s, "d1").Element("properties").Elements().Last(), 6);
            // The air handler's last property reads 5.5 in imperial and 139.7 in metric.
            Assert.Equal(5.5 * perFoot / 12, (double)Object(objects, s, "ahu").Element("properties").Elements().Last(), 6);
            s.Shutdown();
        }

        [Fact]
        public void SelectCoordinatesChoiceIsReadByTheExport()
        {
            string dir = Repo.TempDir();
            // r1 meets a riser of another width: its rectangular connectors take BasisY as their width axis.
            var s = Start("c.model", "site 100 50 10 0", "family air-handler.rfa", "instance ahu \"Air Handler\" \"Small\" 1,0,0",
                "duct d1 \"Round Duct\" 2,0,1 6,0,1 Diameter=1", "duct r1 \"Rectangular Duct\" 0,3,0 0,3,4 Width=1.5 Height=0.75",
                "duct r2 \"Rectangular Duct\" 0,3,4 0,3,8 Width=1 Height=1", "connect r1:1 r2:0");
            // Pressing a choice must make it the split button's current button. The third export
            // switches back, to show that the choice is read anew on each run.
            var split = (SplitButton)s.UIApplication.GetRibbonPanels()[0].GetItems().Single(i => i.Name == "SelectCoords");
            int n = 0;
            Func<string, XElement> export = choice =>
            {
                // n numbers the files, so each export writes a new file.
                string rif = Path.Combine(dir, ++n + ".RIF");
                Assert.Equal(Result.Succeeded, s.Press(choice));
                Assert.Equal(choice, split.CurrentButton.Name);
                Store(s, "Store Graphics Elements", "all");
                Out(s, rif);
                return Read(rif);
            };
            var project = export("ProjectOrign");
            var shared = export("SharedCoords");
            var back = export("ProjectOrign");
            // Every position moves by the site's offset; directions stay.
            var offset = new[] { -1200.0, -600, -120 };
            foreach (string label in new[] { "ahu", "d1", "r1" })
            {
                // Takes the position from each point element. A matrix keeps its last four values,
                // so "... 12 0 0 1" gives 12 0 0. An origin or XYZ keeps its last three.
                Func<XElement, IEnumerable<double[]>> points = o => Object(o, s, label).Descendants().Where(e => e.Name == "origin" || e.Name == "XYZ" || e.Name == "matrix")
                    .Select(e => Reals(e).Reverse().Take(e.Name == "matrix" ? 4 : 3).Reverse().Take(3).ToArray());
                Assert.Equal(points(project).Select(p => p.Zip(offset, (a, b) => Math.Round(a + b, 6))), points(shared).Select(p => p.Select(v => Math.Round(v, 6))));
                Func<XElement, IEnumerable<double[]>> directions = o => Object(o, s, label).Descendants().Where(e => e.Name == "norm" || e.Name == "right").Select(Reals);
                Assert.Equal(directions(project), directions(shared));
                Assert.Equal(points(project), points(back));
            }
            s.Shutdown();
        }

        [Fact]
        public void MappingFileBesideTheHostRenamesItems()
        {
            string rif = Path.Combine(Repo.TempDir(), "m.RIF");
            // The mapping file sits beside the test binaries. It is deleted in finally so that no
            // later test picks it up.
            string dat = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "RevitMapping.dat");
            File.WriteAllLines(dat, new[] { "Air Handler_*: AHU", "Round Duct_: Straight Round", "no colon here" });
            try
            {
                var s = Start(Sample);
                Store(s, "Store Design Line Elements", "ahu", "d1", "e1");
                Out(s, rif);
                var objects = Read(rif);
                // Air Handler_* renames the air handler whatever its type. The Round Duct_ line
                // renames d1. e1 matches no line and keeps its family_type name. The line with no
                // colon causes no failure.
                Assert.Equal(new[] { "AHU", "Straight Round", "Round Elbow_Standard" }, new[] { "ahu", "d1", "e1" }.Select(l => (string)Object(objects, s, l).Element("name")));
                s.Shutdown();
            }
            finally { File.Delete(dat); }
        }
    }
}
