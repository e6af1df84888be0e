/*
 * Runs the import command in a Revit session started by Repo.Start, answers its windows with
 * scripted lines through Answers.Run, and then inspects the resulting document with element
 * collectors. The helpers write model files that list sample families and register an empty
 * mapping file as the last used one. ExportSample produces the exchange file the imports read by
 * storing a selection in the sample model and pressing Out. The first test saves its mapping,
 * checks the log written beside the exchange file, and reuses the saved mapping in a new session.
 * Other tests cover a file written by the external CAD host, host-face choices, cancelled and
 * unreadable input, and two internal utilities reached through reflection.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Autodesk.Revit.DB;
using Autodesk.Revit.DB.Mechanical;
using Autodesk.Revit.DB.Plumbing;
using Xunit;

namespace RVTFabExchange.Tests
{
    /// <summary>ImportCmd run from the stand-in's session as a user would, its windows answered in-process.</summary>
    [Collection("Session")]
    public class ImportTests
    {
        /// <summary>
        /// Full class name of the import command; every RunCommand call in these tests passes it.
        /// </summary>
        const string Cmd = "RVTFabExchange.ImportCmd";

        /// <summary>A model file holding the given sample families (and the template's levels and curve types).</summary>
        static string Model(string dir, string units, params string[] families)
        {
            // The name joins the units and the family count, for example "imperial3.model" for
            // three families. Two models with the same units and count in one directory share a
            // file. The second import in the first test lists four families and so writes
            // "imperial4.model".
            string path = Path.Combine(dir, units + families.Length + ".model");
            // The first line is "units <units>", then one "family <path>" line per argument. A
            // rooted path is written as given. Any other name is taken from Repo.Samples with
            // ".rfa" appended, so "air-handler" becomes Samples/air-handler.rfa.
            File.WriteAllLines(path, new[] { "units " + units }.Concat(families.Select(f => "family " + (Path.IsPathRooted(f) ? f : Path.Combine(Repo.Samples, f + ".rfa")))));
            return path;
        }

        /// <summary>An empty .MAP as the last used mapping file, so the import asks for none.</summary>
        static void FreshMap(string dir)
        {
            string map = Path.Combine(dir, "start.MAP");
            File.WriteAllText(map, "");
            RVTFabExchange.Application.SetLastUsedBIXFile(map);
        }

        /// <summary>
        /// Each call runs a new collector filtered to the exact class T, so the list reflects the
        /// document at the time of the call.
        /// </summary>
        static List<T> All<T>(Document doc) where T : Element =>
            new FilteredElementCollector(doc).OfClass(typeof(T)).ToElements().Cast<T>().ToList();

        /// <summary>
        /// Reads the value as a double in the document's internal units, which is feet for lengths
        /// and radians for angles in the assertions below. A name the element lacks makes the call
        /// on the null lookup throw.
        /// </summary>
        static double Param(Element e, string name) => e.LookupParameter(name).AsDouble();

        /// <summary>
        /// Formats both end points of the curve with at most two decimals, so a duct from (0,6,9)
        /// to (8,6,9) gives "(0,6,9)(8,6,9)". The rounding lets exact string comparison tolerate
        /// small floating-point error.
        /// </summary>
        static string Ends(MEPCurve c)
        {
            Curve k = ((LocationCurve)c.Location).Curve;
            // "0.##" drops trailing zeros, so 6.50 prints as "6.5" and 9.0 prints as "9".
            Func<XYZ, string> p = x => string.Format("({0:0.##},{1:0.##},{2:0.##})", x.X, x.Y, x.Z);
            return p(k.GetEndPoint(0)) + p(k.GetEndPoint(1));
        }

        /// <summary>A face-based family: mapping an item to it offers the host-face options.</summary>
        static string HungTerminal(string dir)
        {
            string hung = Path.Combine(dir, "hung.rfa");
            // Declares a single round HVAC connector and the symbol "Standard" under the family
            // name "Hung Terminal" in Air Terminals. That matches the path the tests open: "Air
            // Terminals/Hung Terminal/Standard".
            File.WriteAllLines(hung, new[] { "family \"Hung Terminal\"", "category \"Air Terminals\"", "host 5",
                "connector Hvac Round 0,0,0 0,-1,0 diameter=1", "symbol \"Standard\"" });
            return hung;
        }

        /// <summary>
        /// Single throws when no instance, or more than one, of that family stands at the point,
        /// which fails the test.
        /// </summary>
        static FamilyInstance Instance(Document doc, string family, XYZ at) =>
            All<FamilyInstance>(doc).Single(i => i.Symbol.Family.Name == family && ((LocationPoint)i.Location).Point.IsAlmostEqualTo(at));

        /// <summary>
        /// True when every connector reports a connection; an instance with no connectors also
        /// gives true.
        /// </summary>
        static bool Connected(FamilyInstance i) => i.MEPModel.ConnectorManager.Connectors.Cast<Connector>().All(c => c.IsConnected);

        /// <summary>The sample model exported by the add-in's own Out button.</summary>
        static string ExportSample(string dir)
        {
            // Uses its own session on sample.model and shuts it down before returning, so the
            // exchange file exists before any import session starts.
            string rif = Path.Combine(dir, "sample.RIF");
            var s = Repo.Start(Path.Combine(Repo.Samples, "sample.model"), new StringWriter());
            s.Select(new[] { "all" });
            // The store tests show that Out is enabled only while a stored set is non-empty, so
            // storing comes before pressing Out.
            s.Press("Store Design Line Elements");
            // The file path answers Out's save dialog.
            Answers.Run(() => s.Press("Out"), rif);
            s.Shutdown();
            return rif;
        }

        /// <summary>Checks what the sample's mapped items become: sizes, positions, parameters, connections, the system.</summary>
        static void AssertSampleImported(Document doc)
        {
            // Collector order is not fixed, so the actual end strings are sorted; the expected
            // array is already written in sorted order.
            Assert.Equal(new[] { "(0,6,9)(8,6,9)", "(11,1,1)(11,8,1)", "(2,0,1)(6,0,1)", "(6.5,0.5,1)(6.5,6,1)", "(7,0,1)(10,0,1)" },
                All<Duct>(doc).Select(Ends).OrderBy(x => x));
            // Exactly one duct uses the rectangular type; 1.5 ft by 0.75 ft is 18 in by 9 in.
            Duct rect = All<Duct>(doc).Single(d => d.DuctType.Name == "Rectangular Duct");
            Assert.Equal(new[] { 1.5, 0.75 }, new[] { Param(rect, "Width"), Param(rect, "Height") });
            // Every other duct is round, with a 1 ft diameter compared to six decimal places.
            Assert.All(All<Duct>(doc).Where(d => d != rect), d => Assert.Equal(1.0, Param(d, "Diameter"), 6));
            Assert.Equal(new[] { "(0,4,0.5)(6,4,0.5)", "(6.25,4.25,0.5)(6.25,9,0.5)" }, All<Pipe>(doc).Select(Ends).OrderBy(x => x));
            // The flex duct keeps four points. No flex pipe exists because FlexPipe is never
            // mapped, and the log reports it as not imported.
            Assert.Equal(4, Assert.Single(All<FlexDuct>(doc)).Points.Count);
            Assert.Empty(All<FlexPipe>(doc));

            // equipment where the model had it, its outlet sized by the calculation (12 in * 1.5 = 1.5 ft)
            FamilyInstance ahu = Instance(doc, "Air Handler", new XYZ(1, 0, 0));
            // The unit faces along +X in the imported model.
            Assert.True(ahu.HandOrientation.IsAlmostEqualTo(new XYZ(1, 0, 0)));
            Assert.Equal(1.5, Param(ahu, "Outlet Diameter"), 6);
            // its lining, written "Inside" 1 in
            Assert.Equal(1.0 / 12, Param(ahu, "Lining Thickness"), 6);
            // terminals sized by the mapped dimension (12 in = 1 ft), on the ends of the duct and the flex duct
            foreach (var at in new[] { new XYZ(11, 12, 1), new XYZ(6.5, 6, 1) })
            {
                FamilyInstance t = Instance(doc, "Air Terminal", at);
                Assert.Equal(1.0, Param(t, "Neck Diameter"), 6);
                // Each terminal has all of its connectors joined.
                Assert.True(Connected(t));
            }
            // the elbow's angle is the constant 90, taken as degrees
            Assert.Equal(Math.PI / 2, Param(Instance(doc, "Round Elbow", new XYZ(10, 0, 1)), "Angle"), 6);
            Assert.True(Connected(Instance(doc, "Round Elbow", new XYZ(10, 0, 1))));
            Assert.True(Connected(Instance(doc, "Round Tee", new XYZ(6.5, 0, 1))));
            Assert.True(Connected(ahu));
            // Counts instances outside Duct Fittings that have any connector in a mechanical
            // system: the air handler and the two terminals give 3, while the tee and the elbow
            // are excluded by category.
            Assert.Equal(3, All<FamilyInstance>(doc).Count(i => i.MEPModel.ConnectorManager.Connectors.Cast<Connector>().Any(c => c.MEPSystem is MechanicalSystem)
                && i.Symbol.Family.FamilyCategory.Name != "Duct Fittings"));
            // All of these instances share one system.
            Assert.Single(All<MechanicalSystem>(doc));
        }

        [Fact]
        public void An_exported_model_is_mapped_created_connected_and_reported_and_its_saved_map_serves_a_second_import()
        {
            string dir = Repo.TempDir();
            // The exchange file is produced in its own session before the import session starts.
            string rif = ExportSample(dir);
            // left beside the tests for the host run in the README
            string map = Path.Combine(Repo.Bin, "sample.MAP");
            // File.Delete does not throw for a missing file; deleting first means the mapping
            // checked later is the one this run saves.
            File.Delete(map);
            // With an empty mapping registered as last used, the first answer the import takes is
            // the exchange file path.
            FreshMap(dir);

            // The model lacks the air terminal family, so the picks below load it from its file.
            var s = Repo.Start(Model(dir, "imperial", "air-handler", "round-elbow", "round-tee"), new StringWriter());
            List<string> shown = null;
            // Records the item list of the first window that has the named list box; Find returns
            // null where there is none, so shown stays null until such a window appears.
            Action<Form> look = f =>
            {
                var list = Answers.Find<ListBox>(f, "importedFamilyItemList");
                // ?? keeps the first capture, so later windows do not replace the order the list
                // was first shown in.
                shown = shown ?? list?.Items.Cast<object>().Select(list.GetItemText).ToList();
            };
            // The rif path answers the file prompt. Each "pick" selects an item and each "open"
            // chooses the family type path it maps to. "Edit Dimension ..." rows set each
            // parameter's map type (Constant, Dimension or Calculation) and its value. The line
            // after "Load Family ..." or "Save Mapping ..." answers that command's file dialog.
            Assert.Equal(Autodesk.Revit.UI.Result.Succeeded, Answers.Run(() => s.RunCommand(Cmd), look, rif,
                "pick Air Handler_Small", "open Mechanical Equipment/Air Handler/Small",
                "pick Round Duct", "open Ducts/Round/Round Duct",
                "pick Rectangular Duct", "open Ducts/Rectangular/Rectangular Duct",
                "pick Pipe", "open Pipes/Standard",
                "pick Round FlexDuct", "open Flex Ducts/Round/Flex Round",
                "pick Round Tee_Standard", "open Duct Fittings/Round Tee/Standard",
                "pick Round Elbow_Standard", "open Duct Fittings/Round Elbow/Standard", "Edit Dimension ...",
                "set Angle | Map Type | Constant", "set Angle | Item Dimensions | 90", "Close",
                // a family not in the model yet, loaded from its file
                "Load Family ...", Path.Combine(Repo.Samples, "air-terminal.rfa"),
                "pick Air Terminal_Standard", "open Air Terminals/Air Terminal/Standard", "Edit Dimension ...",
                "set Neck Diameter | Map Type | Dimension", "set Neck Diameter | Item Dimensions | Neck Diameter", "Close",
                "pick Air Handler_Small", "Edit Dimension ...",
                "set Outlet Diameter | Map Type | Calculation", "set Outlet Diameter | Item Dimensions | Outlet Diameter*1.5",
                "set Fan Power | Map Type | Constant", "set Fan Power | Item Dimensions | 7.5", "Close",
                "Save Mapping ...", map, "OK"));
            // Lists items in the order of the first window. Pipe Elbow_Standard and FlexPipe are
            // listed although no pick maps them.
            Assert.Equal(new[] { "Air Handler_Small", "Round Duct", "Round Tee_Standard", "Round Elbow_Standard", "Air Terminal_Standard",
                "Round FlexDuct", "Rectangular Duct", "Pipe", "Pipe Elbow_Standard", "FlexPipe" }, shown);
            AssertSampleImported(s.Document);
            s.Shutdown();

            // The log is written beside the exchange file with the extension changed to .log.
            string log = File.ReadAllText(Path.ChangeExtension(rif, "log"));
            Assert.Contains("Imported File: " + rif, log);
            // Replacing CRLF with LF and then LF with CRLF gives the log CRLF endings whichever
            // endings it was written with, so the expected multi-line fragments match.
            foreach (string line in new[] { "Equipment:\r\n* Air Handler_Small\r\n", "* Air Terminal_Standard", "Fittings (no taps and caps):\r\n* Round Tee_Standard\r\n* Round Elbow_Standard",
                "MEPCurves:\r\n* Round Duct", "* Round FlexDuct", "* Rectangular Duct", "* Pipe",
                // what failed: a type parameter the instance lacks, and the items left unmapped
                "Warning: Air Handler: Parameter 'Fan Power' not found in the family parameters.",
                "'Pipe Elbow_Standard' not imported.", "'FlexPipe' not imported." })
                Assert.Contains(line, log.Replace("\r\n", "\n").Replace("\n", "\r\n"));

            // The saved mapping is the last used one: a second import shows it and needs only OK.
            s = Repo.Start(Model(dir, "imperial", "air-handler", "round-elbow", "round-tee", "air-terminal"), new StringWriter());
            // Only the file path and OK are answered, because the saved mapping is now the last
            // used one and the model already holds the air terminal family.
            Assert.Equal(Autodesk.Revit.UI.Result.Succeeded, Answers.Run(() => s.RunCommand(Cmd), rif, "OK"));
            AssertSampleImported(s.Document);
            s.Shutdown();
        }

        [Theory]
        [InlineData("metric", null)]
        // an imperial model reads inches unless the box is cleared
        [InlineData("imperial", "check Import Inch Values")]
        public void A_file_written_by_ExportMEP_imports_its_mapped_duct_pipe_tray_flex_and_equipment_in_millimetres(string units, string tick)
        {
            string dir = Repo.TempDir();
            string rif = Path.Combine(dir, "cad.RIF");
            // Runs the CAD host under mono with the drawing and the ExportMEP command; the rif
            // path written to standard input answers its save dialog.
            var psi = new ProcessStartInfo("mono", "\"" + Path.Combine(Repo.Bin, "CadHost.exe") + "\" \"" + Path.Combine(Repo.Bin, "sample-drawing.txt") + "\" ExportMEP")
            { UseShellExecute = false, RedirectStandardInput = true, RedirectStandardOutput = true };
            using (Process p = Process.Start(psi))
            {
                p.StandardInput.WriteLine(rif);
                p.StandardInput.Close();
                // Standard output is read to the end before waiting, so a full output pipe cannot
                // stall the host; the wait is capped at 60 seconds.
                p.StandardOutput.ReadToEnd();
                Assert.True(p.WaitForExit(60000));
            }
            FreshMap(dir);
            // Deleting any cadMap left from an earlier run makes the one read afterwards this
            // run's.
            string cadMap = Path.Combine(Repo.Bin, "cad.MAP");
            File.Delete(cadMap);

            var s = Repo.Start(Model(dir, units, "air-handler"), new StringWriter());
            // In the metric case tick is null; the Where filter drops it, so no checkbox answer is
            // sent.
            Assert.Equal(Autodesk.Revit.UI.Result.Succeeded, Answers.Run(() => s.RunCommand(Cmd), new[] { rif, tick,
                "pick Duct_Rectangular", "open Ducts/Rectangular/Rectangular Duct",
                "pick Pipe_Round", "open Pipes/Standard",
                "pick Cable Tray_Ladder", "open Cable Trays/Ladder Cable Tray",
                "pick Air Handling Unit_Horizontal", "open Mechanical Equipment/Air Handler/Large",
                "pick Flex Duct_Round", "open Flex Ducts/Round/Flex Round",
                "Save Mapping ...", cadMap, "OK" }.Where(line => line != null).ToArray()));
            Document doc = s.Document;
            Duct duct = Assert.Single(All<Duct>(doc));
            // The drawing is in millimetres and the model in feet: 1500/304.8 gives 4.92 and
            // 3000/304.8 gives 9.84.
            Assert.Equal("(0,0,9.84)(4.92,0,9.84)", Ends(duct));
            // A 400 by 200 mm section, converted to feet.
            Assert.Equal(400 / 304.8, Param(duct, "Width"), 6);
            Assert.Equal(200 / 304.8, Param(duct, "Height"), 6);
            Pipe pipe = Assert.Single(All<Pipe>(doc));
            // 2000 mm gives 6.56, 2500 mm gives 8.2 and 3000 mm gives 9.84.
            Assert.Equal("(0,6.56,8.2)(9.84,6.56,8.2)", Ends(pipe));
            Assert.Equal(50 / 304.8, Param(pipe, "Diameter"), 6);
            Assert.Equal("(0,-4.92,11.48)(7.87,-4.92,11.48)", Ends(Assert.Single(All<Autodesk.Revit.DB.Electrical.CableTray>(doc))));
            // The only instance is the air handler, placed with the mapped type "Large".
            Assert.Equal("Large", Assert.Single(All<FamilyInstance>(doc)).Name);
            // the flex duct follows the drawing's spline points, in millimetres there
            Func<XYZ, string> mm = x => string.Format("({0:0.##},{1:0.##},{2:0.##})", x.X * 304.8, x.Y * 304.8, x.Z * 304.8);
            // Multiplying by 304.8 turns the feet back into millimetres; the points match the
            // VERTICES the export tests read from the file.
            Assert.Equal("(1700,200,3000)(1900,700,3000)(2500,1200,2800)", string.Concat(Assert.Single(All<FlexDuct>(doc)).Points.Select(mm)));
            s.Shutdown();

            string log = File.ReadAllText(Path.ChangeExtension(rif, "log"));
            // These three items are left unmapped, and the log names each one as not imported.
            foreach (string item in new[] { "Elbow_Rectangular", "Tee_Round", "Conduit_Round" })
                Assert.Contains("'" + item + "' not imported.", log);
        }

        /// <summary>Calls a static method of the add-in's RevitUtils with these arguments.</summary>
        static object RevitUtils(string name, params object[] args) => typeof(ImportCmd).Assembly.GetType("RVTFabExchange.RevitUtils")
            .GetMethod(name, args.Select(a => a.GetType()).ToArray()).Invoke(null, args);

        [Fact]
        public void The_host_looked_for_in_an_outline_lies_in_it_and_a_cable_tray_fitting_has_its_familys_part_type()
        {
            string dir = Repo.TempDir();
            string elbow = Path.Combine(dir, "tray-elbow.rfa");
            // The family declares its part type and one rectangular cable-tray connector;
            // getCableTrayPartType must return that part type.
            File.WriteAllLines(elbow, new[] { "family \"Tray Elbow\"", "category \"Cable Tray Fittings\"", "parttype CableTrayElbow",
                "connector CableTrayConduit Rectangular 0,0,0 -1,0,0 width=1 height=0.5", "symbol \"Standard\"" });
            string model = Path.Combine(dir, "hosts.model");
            // w1 spans x from 0 to 1 and w2 spans x from 20 to 21; the elbow stands at (5,5,5).
            File.WriteAllLines(model, new[] { "family " + elbow, "wall w1 0,0,0 1,10,10", "wall w2 20,0,0 21,10,10", "instance e \"Tray Elbow\" \"Standard\" 5,5,5" });
            var s = Repo.Start(model, new StringWriter());
            // Set before the reflected calls and cleared in the finally block, so the static never
            // refers to a session that has been shut down.
            ImportCmd.ActiveDocument = s.Document;
            try
            {
                // The outline runs from x=19 to x=22, so it encloses w2 but not w1, and only w2
                // may be returned.
                Assert.Equal(s.Find("w2").Id, ((Element)RevitUtils("lookForHostObject", new Outline(new XYZ(19, -1, -1), new XYZ(22, 11, 11)))).Id);
                Assert.Equal(PartType.CableTrayElbow, RevitUtils("getCableTrayPartType", s.Find("e")));
            }
            finally
            {
                ImportCmd.ActiveDocument = null;
                s.Shutdown();
            }
        }

        [Fact]
        public void A_cancelled_mapping_creates_nothing_and_a_file_the_reader_cannot_read_fails()
        {
            string dir = Repo.TempDir();
            string rif = ExportSample(dir);
            FreshMap(dir);
            string hung = HungTerminal(dir);
            var s = Repo.Start(Model(dir, "imperial", "air-handler", hung), new StringWriter());
            // Counted before the import, so the test can show that the cancelled import and the
            // failed import add nothing.
            int before = new FilteredElementCollector(s.Document).ToElements().Count;

            bool hostOptions = false;
            // the options as the window is asked its last line, after the picks
            Action<Form> look = f => hostOptions = Answers.Find<CheckBox>(f, "ceilingBasedCheckBox")?.Enabled == true && Answers.Find<CheckBox>(f, "wallBasedCheckBox").Enabled;
            // Cancel at the end makes the command report Failed.
            Assert.Equal(Autodesk.Revit.UI.Result.Failed, Answers.Run(() => s.RunCommand(Cmd), look, rif,
                "pick Round Duct", "open Ducts/Round/Round Duct", "pick Air Terminal_Standard", "open Air Terminals/Hung Terminal/Standard",
                "pick Round Duct", "pick Air Terminal_Standard", "Cancel"));
            Assert.True(hostOptions);
            // The element count is unchanged, so nothing was created.
            Assert.Equal(before, new FilteredElementCollector(s.Document).ToElements().Count);

            string text = Path.Combine(dir, "notes.RIF");
            File.WriteAllText(text, "not an exchange file");
            // A plain-text file given as the exchange file also makes the command fail and leaves
            // the element count unchanged.
            Assert.Equal(Autodesk.Revit.UI.Result.Failed, Answers.Run(() => s.RunCommand(Cmd), text));
            Assert.Equal(before, new FilteredElementCollector(s.Document).ToElements().Count);
            s.Shutdown();
        }

        [Fact]
        public void Moving_between_items_hosted_on_a_wall_and_on_a_ceiling_keeps_each_items_host_face()
        {
            string dir = Repo.TempDir();
            string rif = ExportSample(dir);
            FreshMap(dir);
            string hung = HungTerminal(dir);
            var s = Repo.Start(Model(dir, "imperial", hung), new StringWriter());
            string map = Path.Combine(dir, "hosts.MAP");
            // Each item gets its host face while it is selected, and the picks then move between
            // the two items. The mapping is saved before Cancel, so the file exists even though
            // the command is cancelled.
            Answers.Run(() => s.RunCommand(Cmd), rif,
                "pick Air Terminal_Standard", "open Air Terminals/Hung Terminal/Standard",
                "pick Round Elbow_Standard", "open Air Terminals/Hung Terminal/Standard",
                "pick Air Terminal_Standard", "check Wall based", "pick Round Elbow_Standard", "check Ceiling based",
                "pick Air Terminal_Standard", "pick Round Elbow_Standard", "Save Mapping ...", map, "Cancel");
            s.Shutdown();

            // Reads the saved mapping directly, so each item's stored HostFaceType can be checked.
            var read = new RVTFabExchange.Import.MappingFamilyDictionary();
            read.ReadXml(map);
            Assert.Equal(new[] { RVTFabExchange.HostFaceType.Wall, RVTFabExchange.HostFaceType.Ceiling },
                new[] { read["Air Terminal_Standard"].HostFaceType, read["Round Elbow_Standard"].HostFaceType });
        }
    }
}
