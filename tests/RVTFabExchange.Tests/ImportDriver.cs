using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using StandInHost;
using RVTFabExchange;

namespace RVTFabExchange.Tests
{
    /// <summary>
    /// Answers the add-in's modal windows in-process, as a user would: a WinForms timer finds the
    /// topmost modal window while a command runs and hands it to the next queued step.
    /// </summary>
    public sealed class Dialogs : IDisposable
    {
        readonly Queue<Action<Form>> steps = new Queue<Action<Form>>();
        readonly Timer timer = new Timer { Interval = 50 };
        bool busy;
        Form last;
        public readonly List<string> Seen = new List<string>();
        public Exception Error;

        public Dialogs(params Action<Form>[] answers)
        {
            foreach (var a in answers) steps.Enqueue(a);
            timer.Tick += (s, e) => Tick();
            timer.Start();
        }

        void Tick()
        {
            Form form = System.Windows.Forms.Application.OpenForms.Cast<Form>().LastOrDefault(f => f.Modal && f.Visible);
            // A window is answered when two ticks in a row find it on top, so a window that has just
            // closed has also returned from its ShowDialog (and the code after it has run).
            bool steady = form == last;
            last = form;
            if (busy || form == null || !steady) return;
            busy = true;
            last = null;
            form.BeginInvoke((Action)(() =>
            {
                busy = false;
                // the window's title and texts (a message box keeps its text in a field), for the failure message
                Seen.Add(form.Text + string.Concat(All(form).OfType<Label>().Select(l => " " + l.Text)) +
                    string.Concat(form.GetType().GetFields(BindingFlags.Instance | BindingFlags.NonPublic).Where(x => x.FieldType == typeof(string)).Select(x => " " + x.GetValue(form))));
                try
                {
                    if (steps.Count == 0) throw new InvalidOperationException("Unexpected window '" + form.Text + "'");
                    steps.Dequeue()(form);
                }
                catch (Exception e)
                {
                    Error = Error ?? e;
                    form.Close();
                }
            }));
        }

        public void Dispose()
        {
            timer.Dispose();
            if (Error != null) throw new Exception("A dialog step failed after: " + string.Join(", ", Seen), Error);
        }

        static IEnumerable<Control> All(Control parent)
        {
            foreach (Control c in parent.Controls)
            {
                yield return c;
                foreach (Control k in All(c)) yield return k;
            }
        }

        /// <summary>Types the path into a file dialog and opens/saves it.</summary>
        public static Action<Form> File(string path) => f =>
        {
            var box = All(f).OfType<ComboBox>().First(c => c.DropDownStyle != ComboBoxStyle.DropDownList);
            box.Text = path;
            Press("Open", "Save")(f);
        };

        /// <summary>Clicks the first visible button with one of the given texts.</summary>
        public static Action<Form> Press(params string[] texts) => f =>
            All(f).OfType<Button>().First(b => b.Visible && texts.Contains(b.Text.Replace("&", ""))).PerformClick();

        public static T Field<T>(Form f, string name) =>
            (T)f.GetType().GetField(name, BindingFlags.Instance | BindingFlags.NonPublic | BindingFlags.Public).GetValue(f);

        public static object Call(Form f, string name, params object[] args) =>
            f.GetType().GetMethod(name, BindingFlags.Instance | BindingFlags.NonPublic, null, args.Select(a => a?.GetType() ?? typeof(object)).ToArray(), null).Invoke(f, args);

        /// <summary>MappingUI: selects the imported item and double-clicks the tree node at the path (e.g. "Ducts/Round/Round Duct").</summary>
        public static Action<Form> Map(string item, string nodePath) => f =>
        {
            SelectItem(f, item);
            var tree = Field<TreeView>(f, "treeViewFamilies");
            TreeNodeCollection nodes = tree.Nodes;
            TreeNode node = null;
            foreach (string part in nodePath.Split('/'))
            {
                node = nodes.Cast<TreeNode>().First(n => n.Text == part);
                nodes = node.Nodes;
            }
            tree.SelectedNode = node;
            Call(f, "treeViewFamilies_DoubleClick", tree, EventArgs.Empty);
        };

        /// <summary>
        /// Dimension grid (DimMappingUI or MappingUI): sets the map type of the parameter's row, then picks
        /// or types the item dimension (a dimension name, a constant or a formula) as a user would.
        /// </summary>
        public static Action<Form> Dim(string parameter, DimType type, string text) => f =>
        {
            var grid = Field<DataGridView>(f, "mappingDimensionsGrid");
            var row = grid.Rows.Cast<DataGridViewRow>().First(r => (string)r.Cells[0].Value == parameter);
            row.Cells[1].Value = type;
            grid.CurrentCell = row.Cells[2];
            grid.BeginEdit(true);
            grid.EditingControl.Text = text;
            grid.CurrentCell = row.Cells[0];
        };

        public static void SelectItem(Form f, string item)
        {
            var list = Field<ListBox>(f, "importedFamilyItemList");
            list.SelectedIndex = list.Items.Cast<object>().Select(list.GetItemText).ToList().IndexOf(item);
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
