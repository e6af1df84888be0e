// Plays the user of webconnect in the tests. Started as `WebConnect.Tests.exe <webconnect arguments>` in an exchange folder,
// it runs webconnect's own start (My.Application with frmWebConnect as main form) under the config file named by WC_CONFIG,
// does the steps in WC_STEPS (separated by ';') from a timer on the UI thread, answers each dialog, and writes what it sees.
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using Microsoft.VisualBasic.PowerPacks;

namespace WebConnect.Tests
{
    public static class Driver
    {
        static Queue<string> steps;
        static readonly Queue<string> fileAnswers = new Queue<string>();
        static readonly HashSet<Form> answered = new HashSet<Form>();
        static Form main, fileDialog;
        static string fileAnswer;
        static bool busy;

        [STAThread]
        public static void Main(string[] args)
        {
            if (AppDomain.CurrentDomain.IsDefaultAppDomain())
            {
                var setup = new AppDomainSetup { ApplicationBase = AppDomain.CurrentDomain.BaseDirectory, ConfigurationFile = Environment.GetEnvironmentVariable("WC_CONFIG") };
                AppDomain.CreateDomain("webconnect", null, setup).ExecuteAssembly(typeof(Driver).Assembly.Location, args);
                return;
            }
            // Mono reads application settings from the entry assembly's own config file, so the driver hands them on from WC_CONFIG.
            var settings = (System.Configuration.ApplicationSettingsBase)typeof(webconnect.frmWebConnect).Assembly
                .GetType("webconnect.My.MySettings").GetProperty("Default").GetValue(null);
            foreach (var setting in System.Xml.Linq.XDocument.Load(Environment.GetEnvironmentVariable("WC_CONFIG")).Descendants("setting"))
                settings[(string)setting.Attribute("name")] = (string)setting.Element("value");
            steps = new Queue<string>((Environment.GetEnvironmentVariable("WC_STEPS") ?? "").Split(new[] { ';' }, StringSplitOptions.RemoveEmptyEntries));
            var dialogs = new Timer { Interval = 50 };
            dialogs.Tick += (s, e) => Answer();
            dialogs.Start();
            var player = new Timer { Interval = 100 };
            player.Tick += (s, e) => Play();
            player.Start();
            typeof(webconnect.frmWebConnect).Assembly.EntryPoint.Invoke(null, new object[] { args });
            Console.WriteLine("EXIT");
        }

        static void Answer()
        {
            foreach (Form f in Application.OpenForms.Cast<Form>().ToList())
            {
                if (f is webconnect.frmWebConnect)
                {
                    main = f;
                    continue;
                }
                if (!f.Visible) continue;
                if (f.GetType().Name == "DialogForm" && (f == fileDialog || fileAnswers.Count > 0))
                {
                    // A file dialog gets the next queued path and its accept button, tick after tick until it closes.
                    if (f != fileDialog) { fileDialog = f; fileAnswer = fileAnswers.Dequeue(); Console.WriteLine("FILE " + f.Text + ": " + fileAnswer); }
                    f.Controls.OfType<ComboBox>().Last(c => c.GetType() == typeof(ComboBox)).Text = fileAnswer;
                    ((Button)f.AcceptButton).PerformClick();
                    continue;
                }
                if (!answered.Add(f)) continue;
                if (f is webconnect.frmModelNotes)
                    Console.WriteLine("NOTES " + f.Text);
                else if (f.GetType().Name == "MessageBoxForm")
                    Console.WriteLine("MSG " + f.Text + ": " + f.GetType().GetField("msgbox_text", BindingFlags.Instance | BindingFlags.NonPublic).GetValue(f));
                else
                    Console.WriteLine("CANCEL " + f.Text);
                f.Close();
            }
        }

        static T Find<T>(string name) where T : class
        {
            return main.Controls.Find(name, true).FirstOrDefault() as T;
        }

        static void Play()
        {
            // A step waits for the form's Load to end, for every dialog to close and for the step before it.
            if (busy || main == null || !main.Visible || Application.OpenForms.Count > 1 || steps.Count == 0 ||
                new StackTrace().GetFrames().Any(f => f.GetMethod()?.Name == "frmWebConnect_Load")) return;
            busy = true;
            Do(steps.Dequeue());
            busy = false;
        }

        static void Do(string step)
        {
            string verb = step.Split(':')[0], arg = step.Substring(verb.Length).TrimStart(':');
            var repeater = Find<DataRepeater>("DataRepeater1");
            switch (verb)
            {
                case "text": Find<TextBox>("txtKeywords").Text = arg; break;
                case "enter":
                    typeof(Control).GetMethod("OnKeyUp", BindingFlags.Instance | BindingFlags.NonPublic).Invoke(Find<TextBox>("txtKeywords"), new object[] { new KeyEventArgs(Keys.Enter) });
                    break;
                case "maker": var cmb = Find<ComboBox>("cmbManufacturer"); cmb.SelectedIndex = cmb.FindStringExact(arg); break;
                case "check": Find<RadioButton>(arg).Checked = true; break;
                case "click": Find<Button>(arg).PerformClick(); break;
                case "item":
                    var parts = arg.Split(':');
                    var strip = repeater.Controls[int.Parse(parts[0])].Controls.OfType<ToolStrip>().First();
                    strip.Items[parts[1]].PerformClick();
                    break;
                case "select": Find<ListView>("lstDownLoadList").Items[int.Parse(arg)].Selected = true; break;
                case "menu": Find<ListView>("lstDownLoadList").ContextMenuStrip.Items[arg].PerformClick(); break;
                case "file": fileAnswers.Enqueue(arg); break;
                case "close": main.Close(); break;
                case "report": Report(repeater); break;
            }
        }

        static void Report(DataRepeater repeater)
        {
            Console.WriteLine("CAPTION " + Find<Label>("lblResultsInfo").Text);
            Console.WriteLine("SEARCH " + Find<Button>("btnSearch").Enabled);
            Console.WriteLine("BACK " + Find<Button>("btnBack").Visible);
            var cmb = Find<ComboBox>("cmbManufacturer");
            Console.WriteLine("MAKERS " + string.Join("|", Enumerable.Range(0, cmb.Items.Count).Select(i => cmb.GetItemText(cmb.Items[i]))));
            Console.WriteLine("KEYWORDS " + string.Join("|", Find<TextBox>("txtKeywords").AutoCompleteCustomSource.Cast<string>()));
            Console.WriteLine("LIST " + string.Join("|", Find<ListView>("lstDownLoadList").Items.Cast<ListViewItem>().Select(i => i.Text)));
            foreach (Control item in repeater.Controls)
            {
                Func<string, string> t = n => item.Controls[n].Text;
                var pic = (PictureBox)item.Controls["PictureBox1"];
                Console.WriteLine("ITEM " + string.Join("|", t("lblModelDescription"), t("lblManufacturerInfo"), t("lblModelTypeInfo"), t("lblUnitsInfo"),
                    t("lblNoOfItemsInfo"), t("lblUpdatedInfo"), t("lblModelID"), pic.ImageLocation, pic.Image != null, pic.Width + "x" + pic.Height));
            }
        }
    }
}
