// The host program of the CAD stand-in: opens a drawing of its own plain format, loads the plug-ins beside it and runs one command.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.Runtime;

namespace CadHost
{
    /// <summary>
    /// Usage: CadHost &lt;drawing file&gt; &lt;command name&gt;. The plug-ins are the assemblies in
    /// the host's folder that reference it. A window the command opens modally is answered from
    /// standard input, one line each: for a file dialog the path typed into its file name box
    /// (an empty line or end of input presses Cancel), for another window the button to press.
    /// </summary>
    public static class Program
    {
        [STAThread]
        public static int Main(string[] args)
        {
            if (args.Length != 2)
            {
                Console.Error.WriteLine("usage: CadHost <drawing file> <command name>");
                return 2;
            }
            string drawing = Path.GetFullPath(args[0]);
            Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument = new Document(drawing, DrawingFile.Load(drawing));

            MethodInfo command = FindCommand(args[1]);
            if (command == null)
            {
                Console.Error.WriteLine("Unknown command \"" + args[1] + "\".");
                return 2;
            }

            Console.Out.WriteLine("Command: " + args[1]);
            using (Timer answerer = new Timer { Interval = 100 })
            {
                answerer.Tick += (s, e) => AnswerWindows();
                answerer.Start();
                try
                {
                    object target = command.IsStatic ? null : Activator.CreateInstance(command.DeclaringType);
                    command.Invoke(target, null);
                }
                catch (TargetInvocationException ex)
                {
                    Console.Error.WriteLine(ex.InnerException);
                    return 1;
                }
            }
            Console.Out.WriteLine();
            return 0;
        }

        private static MethodInfo FindCommand(string name)
        {
            string hostName = typeof(Program).Assembly.GetName().Name;
            string dir = Path.GetDirectoryName(typeof(Program).Assembly.Location);
            foreach (string file in Directory.GetFiles(dir, "*.dll"))
            {
                Assembly plugin;
                try
                {
                    plugin = Assembly.LoadFrom(file);
                    if (!plugin.GetReferencedAssemblies().Any(a => a.Name == hostName))
                        continue;
                }
                catch (BadImageFormatException)
                {
                    continue;
                }
                foreach (Type type in plugin.GetTypes())
                    foreach (MethodInfo method in type.GetMethods(BindingFlags.Public | BindingFlags.Instance | BindingFlags.Static))
                        if (method.GetCustomAttributes<CommandMethodAttribute>().Any(a => string.Equals(a.GlobalName, name, StringComparison.OrdinalIgnoreCase)))
                            return method;
            }
            return null;
        }

        /// <summary>
        /// Answers the topmost modal window; a window that is still open after its answer is
        /// asked again.
        /// </summary>
        private static void AnswerWindows()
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
                Console.Out.Flush();
                string answer = Console.In.ReadLine();
                if (string.IsNullOrEmpty(answer))
                {
                    Console.Out.WriteLine("*Cancel*");
                    Press(form, buttons.First(b => Plain(b.Text) == "Cancel"));
                    return;
                }
                fileName.Text = answer;
                Press(form, accept);
            }
            else
            {
                Console.Out.Write(form.Text + ": " + string.Join(" ", controls.OfType<Label>().Select(l => l.Text)) +
                    " [" + string.Join("/", buttons.Select(b => Plain(b.Text))) + "] ");
                Console.Out.Flush();
                string answer = Console.In.ReadLine() ?? "";
                Button pressed = buttons.FirstOrDefault(b => string.Equals(Plain(b.Text), answer.Trim(), StringComparison.OrdinalIgnoreCase))
                    ?? buttons.FirstOrDefault(b => b == form.CancelButton) ?? buttons.LastOrDefault();
                if (pressed != null)
                    Press(form, pressed);
                else
                    form.Close();
            }
        }

        /// <summary>
        /// Clicks after the timer's tick has returned, so a window the click opens is answered too.
        /// </summary>
        private static void Press(Form form, Button button)
        {
            pressing = true;
            form.BeginInvoke((Action)(() => { pressing = false; button.PerformClick(); }));
        }

        private static bool pressing;

        private static IEnumerable<Control> All(Control parent)
        {
            foreach (Control c in parent.Controls)
            {
                yield return c;
                foreach (Control k in All(c))
                    yield return k;
            }
        }

        private static string Plain(string text)
        {
            return text.Replace("&", "");
        }
    }
}
