// The stand-in's host program: starts an add-in from its .addin manifest, opens one model of the stand-in's format and runs the given steps.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;

namespace StandInHost
{
    static class Program
    {
        const string Usage = "usage: RevitHost <manifest.addin> <model file> [--select all|none|ID,ID...] [--press BUTTON] [--command CLASS|TEXT] [--list] [--show] ...";

        [STAThread]
        static int Main(string[] args)
        {
            if (args.Length < 2) { Console.Error.WriteLine(Usage); return 2; }
            var session = new Session(Console.Out);
            Answerer.Start(Console.In);
            // the add-ins' family library: the folder of the host's sample families
            session.SetLibraryPath("Library", Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "sample"));
            try
            {
                session.Start(args[0]);
                session.Open(args[1]);
                for (int i = 2; i < args.Length; i++)
                {
                    string step = args[i];
                    Func<string> arg = () => ++i < args.Length ? args[i] : throw new ArgumentException(step + " needs a value");
                    switch (step)
                    {
                        case "--select": string ids = arg(); session.Select(ids == "none" ? new string[0] : ids.Split(',').Select(s => s.Trim())); break;
                        case "--press": session.Press(arg()); break;
                        case "--command": session.RunCommand(arg()); break;
                        case "--list": session.List(); break;
                        case "--show": Show(session); break;
                        default: throw new ArgumentException("Unknown step '" + step + "'. " + Usage);
                    }
                }
                return 0;
            }
            catch (Exception e)
            {
                Console.Error.WriteLine("RevitHost: " + e.Message);
                return 1;
            }
            finally
            {
                session.Shutdown();
            }
        }

        /// <summary>Prints what the user sees: the ribbon's buttons (off when disabled, a split button's current choice) and the selection.</summary>
        static void Show(Session session)
        {
            foreach (var panel in session.UIApplication.GetRibbonPanels())
                Console.WriteLine("Panel '{0}': {1}", panel.Name, string.Join(", ", panel.GetItems().Select(item => item.Name
                    + (item is Autodesk.Revit.UI.SplitButton split ? " (" + split.CurrentButton?.Name + ")" : "") + (item.Enabled ? "" : " [off]"))));
            Console.WriteLine("Selection: {0}", string.Join(",", session.UIApplication.ActiveUIDocument.Selection.GetElementIds().Select(id => id.IntegerValue)));
        }
    }
}
