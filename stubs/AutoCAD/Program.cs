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
            StandInHost.Answerer.Start(Console.In);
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
    }
}
