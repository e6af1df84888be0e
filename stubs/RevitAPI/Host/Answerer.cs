// The host program's stand-in for a user at the dialogs an add-in opens: each modal window is answered from a text reader (standard input).
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;

namespace StandInHost
{
    /// <summary>
    /// Answers the topmost modal window, one line each: for a file dialog the path typed into its file
    /// name box (an empty line or end of input presses Cancel), for another window the button to press
    /// (no such button: its cancel button). A window still open after its answer is asked again, so
    /// lines that work its controls can go before the button line:
    /// "pick TEXT" selects the list item, or the tree node at the path "A/B/C", with that text;
    /// "open TEXT" selects it and double-clicks it (raises its DoubleClick); "set ROW | COLUMN | VALUE" types or chooses the
    /// value in the grid cell of the row whose first cell shows ROW, under the column header COLUMN;
    /// "check TEXT" clicks the check box with that text (raises its Click, which ticks or clears it).
    /// </summary>
    public static class Answerer
    {
        static TextReader answers;
        static TextWriter log;
        static bool pressing;

        /// <summary>Answers from the reader, each question and answer written to the log (standard output), until the returned timer is disposed.</summary>
        public static Timer Start(TextReader reader, TextWriter output = null)
        {
            answers = reader;
            log = output ?? Console.Out;
            var timer = new Timer { Interval = 100 };
            timer.Tick += (s, e) => Answer();
            // With no display there are no windows to answer; the steps that open none still run.
            try { timer.Start(); }
            catch (TypeInitializationException) { GC.SuppressFinalize(timer); return null; }
            return timer;
        }

        static void Answer()
        {
            Form form = Application.OpenForms.Cast<Form>().LastOrDefault(f => f.Modal && f.Visible);
            if (pressing || form == null)
                return;
            List<Control> controls = All(form).ToList();
            List<Button> buttons = controls.OfType<Button>().Where(b => b.Visible).ToList();
            ComboBox fileName = controls.OfType<ComboBox>().FirstOrDefault(c => c.DropDownStyle != ComboBoxStyle.DropDownList);
            Button accept = buttons.FirstOrDefault(b => Plain(b.Text) == "Save" || Plain(b.Text) == "Open");
            if (fileName != null && accept != null)
            {
                log.Write(form.Text + " [" + fileName.Text + "]: ");
                string answer = answers.ReadLine();
                log.WriteLine(answer ?? "");
                if (string.IsNullOrEmpty(answer))
                {
                    Press(form, buttons.First(b => Plain(b.Text) == "Cancel"));
                    return;
                }
                fileName.Text = answer;
                Press(form, accept);
            }
            else
            {
                log.Write(form.Text + " [" + string.Join("/", buttons.Select(b => Plain(b.Text))) + "]: ");
                string answer = (answers.ReadLine() ?? "").Trim();
                log.WriteLine(answer);
                Action act = Act(controls.Where(c => c.Visible).ToList(), answer);
                if (act != null)
                {
                    Later(form, act);
                    return;
                }
                Button pressed = buttons.FirstOrDefault(b => string.Equals(Plain(b.Text), answer, StringComparison.OrdinalIgnoreCase))
                    ?? buttons.FirstOrDefault(b => b == form.CancelButton);
                if (pressed != null)
                    Press(form, pressed);
                else
                    form.Close();
            }
        }

        static void Press(Form form, Button button) => Later(form, button.PerformClick);

        // Clicks (or works the controls) after the tick has returned, so a window this opens is answered too.
        static void Later(Form form, Action act)
        {
            pressing = true;
            form.BeginInvoke((Action)(() => { pressing = false; act(); }));
        }

        // What a "pick", "open", "set" or "check" line does to the window's controls (null for another line).
        static Action Act(List<Control> controls, string answer)
        {
            string verb = answer.Split(' ')[0], text = answer.Substring(verb.Length).Trim();
            string[] cell = text.Split('|').Select(s => s.Trim()).ToArray();
            if (verb == "set")
            {
                foreach (DataGridView grid in controls.OfType<DataGridView>())
                {
                    DataGridViewRow row = grid.Rows.Cast<DataGridViewRow>().FirstOrDefault(r => Equals(r.Cells[0].FormattedValue, cell[0]));
                    DataGridViewColumn column = cell.Length != 3 ? null : grid.Columns.Cast<DataGridViewColumn>().FirstOrDefault(c => c.HeaderText == cell[1]);
                    if (row != null && column != null)
                        return () =>
                        {
                            grid.CurrentCell = row.Cells[column.Index];
                            grid.BeginEdit(true);
                            if (grid.EditingControl != null) grid.EditingControl.Text = cell[2]; else grid.CurrentCell.Value = cell[2];
                            grid.CurrentCell = row.Cells[column.Index == 0 ? 1 : 0]; // leaving the cell commits it
                        };
                }
            }
            else if (verb == "pick" || verb == "open")
            {
                foreach (Control c in controls)
                {
                    int item = c is ListBox list ? list.Items.Cast<object>().Select(list.GetItemText).ToList().IndexOf(text) : -1;
                    TreeNodeCollection nodes = (c as TreeView)?.Nodes;
                    TreeNode node = null;
                    foreach (string part in text.Split('/'))
                        nodes = (node = nodes?.Cast<TreeNode>().FirstOrDefault(n => n.Text == part))?.Nodes;
                    if (item >= 0 || node != null)
                        return () =>
                        {
                            if (node != null) ((TreeView)c).SelectedNode = node; else ((ListBox)c).SelectedIndex = item;
                            if (verb == "open")
                                typeof(Control).GetMethod("OnDoubleClick", BindingFlags.Instance | BindingFlags.NonPublic).Invoke(c, new object[] { EventArgs.Empty });
                        };
                }
            }
            else if (verb == "check")
            {
                CheckBox box = controls.OfType<CheckBox>().FirstOrDefault(b => b.Enabled && Plain(b.Text) == text);
                if (box != null)
                    return () => typeof(Control).GetMethod("OnClick", BindingFlags.Instance | BindingFlags.NonPublic).Invoke(box, new object[] { EventArgs.Empty });
            }
            else
                return null;
            return () => log.WriteLine("(nothing shows '" + text + "')");
        }

        static IEnumerable<Control> All(Control parent)
        {
            foreach (Control c in parent.Controls)
            {
                yield return c;
                foreach (Control k in All(c))
                    yield return k;
            }
        }

        static string Plain(string text) => text.Replace("&", "");
    }
}
