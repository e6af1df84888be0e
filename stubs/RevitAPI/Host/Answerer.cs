// The host program's stand-in for a user at the dialogs an add-in opens: each modal window is answered from a text reader (standard input).
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows.Forms;

namespace StandInHost
{
    /// <summary>
    /// Answers the topmost modal window, one line each: for a file dialog the path typed into its file
    /// name box (an empty line or end of input presses Cancel), for another window the button to press
    /// (no such button: its cancel button). A window still open after its answer is asked again.
    /// </summary>
    static class Answerer
    {
        static TextReader answers;
        static bool pressing;

        public static void Start(TextReader reader)
        {
            answers = reader;
            var timer = new Timer { Interval = 100 };
            timer.Tick += (s, e) => Answer();
            // With no display there are no windows to answer; the steps that open none still run.
            try { timer.Start(); }
            catch (TypeInitializationException) { GC.SuppressFinalize(timer); }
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
                Console.Out.Write(form.Text + " [" + fileName.Text + "]: ");
                string answer = answers.ReadLine();
                Console.Out.WriteLine(answer ?? "");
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
                Console.Out.Write(form.Text + " [" + string.Join("/", buttons.Select(b => Plain(b.Text))) + "]: ");
                string answer = (answers.ReadLine() ?? "").Trim();
                Console.Out.WriteLine(answer);
                Button pressed = buttons.FirstOrDefault(b => string.Equals(Plain(b.Text), answer, StringComparison.OrdinalIgnoreCase))
                    ?? buttons.FirstOrDefault(b => b == form.CancelButton);
                if (pressed != null)
                    Press(form, pressed);
                else
                    form.Close();
            }
        }

        // Clicks after the tick has returned, so a window the click opens is answered too.
        static void Press(Form form, Button button)
        {
            pressing = true;
            form.BeginInvoke((Action)(() => { pressing = false; button.PerformClick(); }));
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
