/*
 * Runs the CAD host under mono on a drawing with the ExportMEP command, feeds its save dialog
 * through standard input, and checks its output and the binary .RIF file it writes. Rif reads that
 * file with bXMLWrapper and turns tag names into numbers through the plug-in's XmlTags enum, found
 * by reflection. SampleExport exports the sample drawing once for all tests of ExportMepTests and
 * deletes its directory afterwards. The endings tests each use their own temporary directory,
 * delete it in finally, and check that an empty selection, a failing part or a cancelled dialog
 * writes no .RIF file.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using bXMLManaged;
using Xunit;

namespace TellaZa.Tests
{
    /// <summary>
    /// Runs the host program as a user would: the drawing and the command on its command line, the
    /// save dialog answered on standard input.
    /// </summary>
    public static class Host
    {
        /// <summary>
        /// CodeBase is a URI, so LocalPath turns it into the file path whose directory holds the
        /// host and the sample drawing.
        /// </summary>
        public static string Dir => Path.GetDirectoryName(new Uri(typeof(Host).Assembly.CodeBase).LocalPath);
        public static string SampleDrawing => Path.Combine(Dir, "sample-drawing.txt");

        public static string Run(string drawing, string input)
        {
            ProcessStartInfo psi = new ProcessStartInfo("mono", "\"" + Path.Combine(Dir, "CadHost.exe") + "\" \"" + drawing + "\" ExportMEP")
            {
                UseShellExecute = false,
                RedirectStandardInput = true,
                RedirectStandardOutput = true,
                RedirectStandardError = true
            };
            using (Process p = Process.Start(psi))
            {
                // Input is written and closed first, so the host reads it to the end.
                p.StandardInput.Write(input);
                p.StandardInput.Close();
                // Both streams are read asynchronously while the process runs, so a full pipe
                // cannot block the host during the wait.
                var error = p.StandardError.ReadToEndAsync();
                var output = p.StandardOutput.ReadToEndAsync();
                // After 90 seconds the host is killed, and the exception carries what it had
                // printed.
                if (!p.WaitForExit(90000))
                {
                    p.Kill();
                    throw new TimeoutException("host did not end: " + output.Result);
                }
                // A non-zero exit code fails the test with both streams in the message.
                Assert.True(p.ExitCode == 0, output.Result + error.Result);
                return output.Result;
            }
        }

        public static string TempDir()
        {
            // A new GUID in "N" form gives each caller its own directory.
            string dir = Path.Combine(Path.GetTempPath(), "tellaza-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(dir);
            return dir;
        }
    }

    /// <summary>
    /// Reads a .RIF back by the plug-in's own tag table.
    /// </summary>
    public class Rif
    {
        /// <summary>
        /// XmlTags is looked up by name in the assembly that holds TellaZa.Utils.
        /// </summary>
        private static readonly Type Tags = typeof(TellaZa.Utils).Assembly.GetType("RVTFabExchange.XmlTags");
        public readonly bXMLWrapper R;

        public Rif(string path)
        {
            // The reader is sized by the NO_OF_TAGS member of the enum.
            R = new bXMLWrapper(path, (int)Enum.Parse(Tags, "NO_OF_TAGS"));
            R.bXMLFile_ReadBinary();
        }

        /// <summary>
        /// Tag names carry an "SLX_" prefix, so Tag("NAME") parses SLX_NAME.
        /// </summary>
        public static int Tag(string name) => (int)Enum.Parse(Tags, "SLX_" + name);
        /// <summary>
        /// The tests treat IntPtr.Zero from this call as a missing child.
        /// </summary>
        public IntPtr Child(IntPtr node, string tag) => R.GetChildByTag(node, Tag(tag));
        public IntPtr[] Children(IntPtr node) => Enumerable.Range(0, R.ChildCount(node)).Select(i => R.GetChildByIndex(node, i)).ToArray();
        public string Text(IntPtr node) => R.GetTextData(node);
        public string Attr(IntPtr node, string tag) => R.GetTextAttribute(node, Tag(tag));
        /// <summary>
        /// Reads the first n reals of a node, for example 16 for a matrix or 3 for a point.
        /// </summary>
        public double[] Reals(IntPtr node, int n) => Enumerable.Range(0, n).Select(i => R.GetRealData(node, i)).ToArray();
        public IntPtr[] Objects => Children(Child(R.RootElement(), "OBJECTS"));
        /// <summary>
        /// Single fails unless exactly one object carries the name.
        /// </summary>
        public IntPtr Object(string name) => Objects.Single(o => Text(Child(o, "NAME")) == name);
    }

    public class SampleExport : IDisposable
    {
        /// <summary>
        /// Field initialisers run before the constructor body, so the directory exists when the
        /// host writes into it.
        /// </summary>
        public readonly string Dir = Host.TempDir();
        public readonly string Path;
        public readonly string Output;
        public readonly Rif Rif;

        public SampleExport()
        {
            // The answer is the path without an extension; the file then appears as sample.RIF,
            // with the extension added.
            Output = Host.Run(Host.SampleDrawing, System.IO.Path.Combine(Dir, "sample") + "\n");
            Path = System.IO.Path.Combine(Dir, "sample.RIF");
            Rif = new Rif(Path);
        }

        /// <summary>
        /// Deletes the directory and everything in it once all tests sharing the fixture have run.
        /// </summary>
        public void Dispose() => Directory.Delete(Dir, true);
    }

    public class ExportMepTests : IClassFixture<SampleExport>
    {
        private readonly SampleExport export;
        private readonly Rif rif;

        public ExportMepTests(SampleExport export)
        {
            this.export = export;
            rif = export.Rif;
        }

        [Fact]
        public void ExportMEP_writes_each_selected_part_with_its_data()
        {
            // The nine objects here are the nine names checked next.
            Assert.Contains("Command executed successfully, 9 objects processed and saved to " + export.Path, export.Output);

            // The drawing's line does not pass the command's filter.
            Assert.Equal(new[] { "Air Handling Unit_Horizontal", "Duct_Rectangular", "Elbow_Rectangular", "Flex Duct_Round",
                "Pipe_Round", "Tee_Round", "Cable Tray_Ladder", "Conduit_Round", "Flex Pipe_Round" },
                rif.Objects.Select(o => rif.Text(rif.Child(o, "NAME"))));
            // Nine distinct GUIDs, so no two objects share one.
            Assert.Equal(9, rif.Objects.Select(o => rif.Attr(o, "GUID")).Distinct().Count());

            IntPtr duct = rif.Object("Duct_Rectangular");
            Assert.Equal("Supply Air", rif.Text(rif.Child(rif.Child(duct, "SERVICES"), "SERVICE")));
            Assert.Equal("Not Set", rif.Text(rif.Child(rif.Child(duct, "SECTION"), "NAME")));
            IntPtr insulation = rif.Child(duct, "INSULATION");
            Assert.Equal("Material", rif.Text(rif.Child(insulation, "TYPE")));
            Assert.Equal(25.0, rif.R.GetRealData(rif.Child(insulation, "GAUGE")));
            // The tee has no insulation node at all.
            Assert.Equal(IntPtr.Zero, rif.Child(rif.Object("Tee_Round"), "INSULATION"));

            // X axis, Y axis, Z axis (their cross product) and origin, one row each.
            Assert.Equal(new double[] { 0, 1, 0, 0, -1, 0, 0, 0, 0, 0, 1, 0, 0, -1000, 3600, 1 },
                rif.Reals(rif.Child(rif.Object("Conduit_Round"), "MATRIX"), 16));

            // Catalogue data by its type, then the hyperlinks.
            IntPtr props = rif.Child(duct, "PROPERTIES");
            // Catalogue values come first, in order, then the hyperlink as a string.
            Assert.Equal("ACAD MEP Part Data", rif.Attr(props, "GROUP"));
            Assert.Equal(new[] { "Length real 1500", "Segments int 1", "Lined bool false", "Material string Galvanised Steel", "Hyperlink1 string Duct specification" },
                rif.Children(props).Select(p => rif.Attr(p, "NAME") + " " + rif.Attr(p, "TYPE") + " " + rif.Text(p)));
            // The Length value is also readable as real data, not only as text.
            Assert.Equal(1500.0, rif.R.GetRealData(rif.Children(props)[0]));
        }

        [Fact]
        public void Connectors_are_the_point_connectors_with_a_profile_with_their_shape_size_and_frame()
        {
            // The unit's connector without a profile and the duct's curve connector are left out.
            Assert.Single(rif.Children(rif.Child(rif.Object("Air Handling Unit_Horizontal"), "CONNECTORS")));
            // The duct's two point connectors are numbered from 0.
            Assert.Equal(new[] { "0", "1" }, rif.Children(rif.Child(rif.Object("Duct_Rectangular"), "CONNECTORS")).Select(c => rif.Attr(c, "INDEX")));

            // Index 1 is the elbow's second connector, whose INDEX attribute is "1".
            IntPtr elbowOut = rif.Children(rif.Child(rif.Object("Elbow_Rectangular"), "CONNECTORS"))[1];
            Assert.Equal("1", rif.Attr(elbowOut, "INDEX"));
            Assert.Equal("Rectangular", rif.Text(rif.Child(elbowOut, "SHAPE")));
            Assert.Equal(400.0, rif.R.GetRealData(rif.Child(elbowOut, "WIDTH")));
            Assert.Equal(200.0, rif.R.GetRealData(rif.Child(elbowOut, "HEIGHT")));
            Assert.Equal("real", rif.Attr(rif.Child(elbowOut, "WIDTH"), "TYPE"));
            Assert.Equal(new double[] { 1700, 200, 3000 }, rif.Reals(rif.Child(elbowOut, "ORIGIN"), 3));
            Assert.Equal(new double[] { 0, 1, 0 }, rif.Reals(rif.Child(elbowOut, "NORM"), 3));
            Assert.Equal(new double[] { -1, 0, 0 }, rif.Reals(rif.Child(elbowOut, "RIGHT"), 3));
            Assert.Equal("real[3]", rif.Attr(rif.Child(elbowOut, "RIGHT"), "TYPE"));

            // Index 2 is the tee's third connector; its round size is stored under WIDTH.
            IntPtr teeBranch = rif.Children(rif.Child(rif.Object("Tee_Round"), "CONNECTORS"))[2];
            Assert.Equal("Round", rif.Text(rif.Child(teeBranch, "SHAPE")));
            Assert.Equal(25.0, rif.R.GetRealData(rif.Child(teeBranch, "WIDTH")));
        }

        [Fact]
        public void Only_flex_parts_carry_their_spline_points()
        {
            IntPtr vertices = rif.Child(rif.Object("Flex Duct_Round"), "VERTICES");
            Assert.Equal(new[] { "1700 200 3000", "1900 700 3000", "2500 1200 2800" },
                rif.Children(vertices).Select(v => string.Join(" ", rif.Reals(v, 3))));
            // Looking up the XYZ tag returns the first vertex.
            Assert.Equal(rif.Children(vertices)[0], rif.Child(vertices, "XYZ"));
            Assert.Equal(new[] { "0 0 0", "100 100 0" },
                rif.Children(rif.Child(rif.Object("Flex Pipe_Round"), "VERTICES")).Select(v => string.Join(" ", rif.Reals(v, 3))));
            // A part that is not flex has no VERTICES node.
            Assert.Equal(IntPtr.Zero, rif.Child(rif.Object("Duct_Rectangular"), "VERTICES"));
        }
    }

    public class ExportMepEndingsTests
    {
        [Fact]
        public void A_selection_with_no_MEP_part_ends_before_the_dialog_and_writes_nothing()
        {
            string dir = Host.TempDir();
            try
            {
                string drawing = Path.Combine(dir, "plan.txt");
                // The drawing holds only a line, which the filter does not pass.
                File.WriteAllText(drawing, "[LINE]\n");
                string output = Host.Run(drawing, Path.Combine(dir, "out") + "\n");
                // The command reports "0 found" and stops before the save dialog appears.
                Assert.Contains("0 found", output);
                Assert.DoesNotContain("MEP Export File Location", output);
                Assert.DoesNotContain("Command executed", output);
                Assert.Empty(Directory.GetFiles(dir, "*.RIF"));
            }
            finally
            {
                Directory.Delete(dir, true);
            }
        }

        [Fact]
        public void A_part_that_fails_to_export_writes_nothing_and_says_so()
        {
            string dir = Host.TempDir();
            try
            {
                // The second duct has no part type, so its name cannot be read.
                string drawing = Path.Combine(dir, "plan.txt");
                // The second duct has a system but no PartType or PartSubType.
                File.WriteAllText(drawing, "[AECB_DUCT]\nPartType = Duct\nPartSubType = Round\nSystem = Supply Air\n[AECB_DUCT]\nSystem = Supply Air\n");
                string output = Host.Run(drawing, Path.Combine(dir, "out") + "\n");
                // The failure is reported on a new line and no file is left behind.
                Assert.Contains("\nExport MEP failed: ", output);
                Assert.DoesNotContain("Command executed", output);
                Assert.Empty(Directory.GetFiles(dir, "*.RIF"));
            }
            finally
            {
                Directory.Delete(dir, true);
            }
        }

        [Fact]
        public void A_cancelled_dialog_writes_nothing_and_says_so()
        {
            string dir = Host.TempDir();
            try
            {
                string drawing = Path.Combine(dir, "plan.txt");
                File.Copy(Host.SampleDrawing, drawing);
                // An empty answer cancels the save dialog.
                string output = Host.Run(drawing, "\n");
                // The dialog suggests the drawing's name without its extension.
                Assert.Contains("MEP Export File Location [plan]", output);
                Assert.Contains("\nExport MEP Cancelled", output);
                Assert.Empty(Directory.GetFiles(dir, "*.RIF"));
            }
            finally
            {
                Directory.Delete(dir, true);
            }
        }
    }
}
