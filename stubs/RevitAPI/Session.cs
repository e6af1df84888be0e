// The stand-in's host session: plays the host program for an add-in (reads its .addin manifest, starts it, opens one model, presses buttons, runs commands).
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Xml;
using Autodesk.Revit.DB;
using Autodesk.Revit.UI;

namespace StandInHost
{
    public class Session
    {
        class AddIn { public string Type, AssemblyPath, ClassName, Text; }

        readonly List<AddIn> addIns = new List<AddIn>();
        readonly List<IExternalApplication> started = new List<IExternalApplication>();
        readonly Dictionary<string, Element> labels = new Dictionary<string, Element>();
        readonly TextWriter log;

        public Autodesk.Revit.ApplicationServices.Application Application { get; } = new Autodesk.Revit.ApplicationServices.Application();
        public UIApplication UIApplication { get; }
        public UIControlledApplication ControlledApplication { get; }
        public Document Document => UIApplication.ActiveUIDocument?.Document;

        public Session(TextWriter log)
        {
            this.log = log ?? TextWriter.Null;
            TaskDialog.Output = this.log;
            UIApplication = new UIApplication(Application);
            ControlledApplication = new UIControlledApplication(UIApplication);
            AppDomain.CurrentDomain.AssemblyResolve += Resolve;
        }

        Assembly Resolve(object sender, ResolveEventArgs args)
        {
            string name = new AssemblyName(args.Name).Name + ".dll";
            foreach (var dir in addIns.Select(a => Path.GetDirectoryName(a.AssemblyPath)).Distinct())
                if (File.Exists(Path.Combine(dir, name))) return Assembly.LoadFrom(Path.Combine(dir, name));
            return null;
        }

        /// <summary>Reads the manifest and starts each application in it (OnStartup), as the host does at its start.</summary>
        public void Start(string manifestPath)
        {
            var x = new XmlDocument();
            x.Load(manifestPath);
            string dir = Path.GetDirectoryName(Path.GetFullPath(manifestPath));
            foreach (XmlElement a in x.SelectNodes("/RevitAddIns/AddIn"))
            {
                string asm = a["Assembly"]?.InnerText.Trim() ?? throw new FormatException("An AddIn has no Assembly.");
                addIns.Add(new AddIn
                {
                    Type = a.GetAttribute("Type"),
                    AssemblyPath = Path.IsPathRooted(asm) ? asm : Path.Combine(dir, asm.Replace('\\', Path.DirectorySeparatorChar)),
                    ClassName = a["FullClassName"]?.InnerText.Trim(),
                    Text = (a["Text"] ?? a["Name"])?.InnerText.Trim(),
                });
            }
            foreach (var a in addIns.Where(a => a.Type == "Application"))
            {
                var app = (IExternalApplication)Create(a.AssemblyPath, a.ClassName);
                var r = app.OnStartup(ControlledApplication);
                log.WriteLine("OnStartup {0}: {1}", a.ClassName, r);
                if (r == Result.Succeeded) started.Add(app);
            }
        }

        static object Create(string assemblyPath, string className)
        {
            var asm = Assembly.LoadFrom(assemblyPath);
            var type = asm.GetType(className) ?? throw new TypeLoadException("No class '" + className + "' in " + assemblyPath);
            return Activator.CreateInstance(type);
        }

        /// <summary>Sets the family library folder the add-ins are given (GetLibraryPaths).</summary>
        public void SetLibraryPath(string name, string folder) => ControlledApplication.ControlledApplication.libraryPaths[name] = folder;

        /// <summary>Opens a model file of the stand-in's format as the active document.</summary>
        public Document Open(string modelPath)
        {
            labels.Clear();
            var doc = ModelFile.Load(Application, modelPath, labels);
            UIApplication.ActiveUIDocument = new UIDocument(doc);
            log.WriteLine("Opened {0}: {1} elements", Path.GetFileName(modelPath), doc.AllElements.Count());
            return doc;
        }

        /// <summary>The element a model file label or an element id names.</summary>
        public Element Find(string idOrLabel)
        {
            Element e;
            if (labels.TryGetValue(idOrLabel, out e)) return e;
            int id;
            if (int.TryParse(idOrLabel, out id)) return Document.GetElement(new ElementId(id));
            return null;
        }

        /// <summary>Selects the named elements, or every element of the model when given "all".</summary>
        public void Select(IEnumerable<string> idsOrAll)
        {
            var list = idsOrAll.ToList();
            var ids = list.Count == 1 && list[0] == "all"
                ? Document.AllElements.Where(e => e is MEPCurve || e is FamilyInstance).Select(e => e.Id).ToList()
                : list.Select(s => Find(s)?.Id ?? throw new ArgumentException("No element '" + s + "'.")).ToList();
            UIApplication.ActiveUIDocument.Selection.SetElementIds(ids);
            log.WriteLine("Selected {0} element(s)", ids.Count);
        }

        /// <summary>
        /// Presses a ribbon button by name: a push button runs its command; a button in a split button
        /// becomes its current button and runs; a split button runs its current button. A disabled button does nothing.
        /// </summary>
        public Result Press(string name)
        {
            foreach (var item in UIApplication.GetRibbonPanels().SelectMany(p => p.GetItems()))
            {
                PushButton button = null;
                if (item.Name == name) button = item as PushButton ?? (item as SplitButton)?.CurrentButton;
                else if (item is PulldownButton pd && (button = pd.GetItems().FirstOrDefault(b => b.Name == name)) != null && pd is SplitButton sb)
                    sb.CurrentButton = button;
                if (button == null) continue;
                if (!item.Enabled || !button.Enabled)
                {
                    log.WriteLine("Button '{0}' is disabled", name);
                    return Result.Cancelled;
                }
                return Run(button.AssemblyName, button.ClassName, name);
            }
            throw new ArgumentException("No ribbon button '" + name + "'.");
        }

        /// <summary>Runs a command of the manifest, named by its class or its text.</summary>
        public Result RunCommand(string classOrText)
        {
            var a = addIns.FirstOrDefault(x => x.Type == "Command" && (x.ClassName == classOrText || x.Text == classOrText))
                ?? throw new ArgumentException("No command '" + classOrText + "' in the manifest.");
            return Run(a.AssemblyPath, a.ClassName, a.Text ?? a.ClassName);
        }

        Result Run(string assemblyPath, string className, string label)
        {
            if (Document == null) throw new InvalidOperationException("No document is open.");
            string message = "";
            var elements = new ElementSet();
            Result r;
            try
            {
                var cmd = (IExternalCommand)Create(assemblyPath, className);
                r = cmd.Execute(new ExternalCommandData(UIApplication), ref message, elements);
            }
            catch (Exception e)
            {
                message = e.GetType().Name + ": " + e.Message;
                r = Result.Failed;
            }
            log.WriteLine("{0}: {1}{2}", label, r, string.IsNullOrEmpty(message) ? "" : " - " + message);
            return r;
        }

        /// <summary>Prints the model's curves, family instances and systems.</summary>
        public void List()
        {
            foreach (var l in ModelFile.Describe(Document)) log.WriteLine(l);
        }

        /// <summary>Calls OnShutdown of every started application.</summary>
        public void Shutdown()
        {
            foreach (var app in started)
                log.WriteLine("OnShutdown {0}: {1}", app.GetType().FullName, app.OnShutdown(ControlledApplication));
            started.Clear();
            AppDomain.CurrentDomain.AssemblyResolve -= Resolve;
        }
    }
}
