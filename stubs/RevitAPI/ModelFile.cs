// The stand-in's own plain text model file: each line makes elements through the stand-in's creation calls.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using Autodesk.Revit.DB;
using Autodesk.Revit.DB.Electrical;
using Autodesk.Revit.DB.Mechanical;
using Autodesk.Revit.DB.Plumbing;
using Autodesk.Revit.DB.Structure;

namespace StandInHost
{
    /// <summary>
    /// A model, one statement a line (lengths in feet, points x,y,z, words as in FamilyFile; NAME=value words set parameters):
    ///   units metric|imperial                     site eastwest northsouth elevation angle
    ///   level "Name" elevation                    family path.rfa   (relative to the model file)
    ///   duct|pipe|tray ID "Type" x,y,z x,y,z [level="Level 1"] [Diameter=..|Width=.. Height=..] ["Insulation Thickness=.."]
    ///   flexduct|flexpipe ID "Type" x,y,z x,y,z [x,y,z ...]
    ///   instance ID "Family" "Symbol" x,y,z [xdir=x,y,z] [zdir=x,y,z] [level=..]
    ///   routing "CurveType" Elbows|Junctions|Crosses|Transitions|Unions|TransitionsRectangularToRound "Family" "Symbol"
    ///   traytype "CableTrayType" Elbow|Tee|Cross|Transition "Family" "Symbol"
    ///   fitting ID elbow|union|transition|tee|cross ID:n ID:n [ID:n ID:n]      takeoff ID CURVE ID:n
    ///   flex ID duct|pipe "Type" ID:n ID:n        connect ID:n ID:n
    ///   system ID mechanical|piping SystemType [base=ID:n] ID:n ... [name="..."]
    ///   param ID "Name" value                     wall|ceiling ID x,y,z x,y,z
    /// ID is a label the file gives; ID:n is the connector with index n of that element.
    /// </summary>
    public static class ModelFile
    {
        static readonly IFormatProvider inv = CultureInfo.InvariantCulture;

        /// <summary>A new project from the default template with the file's elements; labels maps the file's ids to elements.</summary>
        public static Document Load(Autodesk.Revit.ApplicationServices.Application app, string path, Dictionary<string, Element> labels)
        {
            var doc = app.NewProjectDocument(Path.GetFileName(path));
            var t = new Transaction(doc, "Load model");
            t.Start();
            int n = 0;
            foreach (var line in File.ReadAllLines(path))
            {
                n++;
                var w = FamilyFile.Words(line);
                if (w.Count == 0) continue;
                try { Statement(doc, Path.GetDirectoryName(Path.GetFullPath(path)), w, labels); }
                catch (Exception e) when (!(e is FormatException && e.Message.StartsWith(path)))
                {
                    t.RollBack();
                    throw new FormatException(string.Format("{0} line {1}: {2}", path, n, e.Message), e);
                }
            }
            t.Commit();
            return doc;
        }

        static void Statement(Document doc, string dir, List<string> w, Dictionary<string, Element> labels)
        {
            Func<string, Element> el = id => labels.ContainsKey(id) ? labels[id] : throw new FormatException("No element '" + id + "'.");
            Func<string, Connector> conn = s =>
            {
                int i = s.LastIndexOf(':');
                if (i < 0) throw new FormatException("Expected ID:n, got '" + s + "'.");
                var e = el(s.Substring(0, i));
                var cm = e is MEPCurve c ? c.ConnectorManager : (e as FamilyInstance)?.MEPModel?.ConnectorManager;
                return cm?.Lookup(int.Parse(s.Substring(i + 1), inv)) ?? throw new FormatException("No connector '" + s + "'.");
            };
            var points = w.Skip(1).Where(x => x.Count(ch => ch == ',') == 2 && !x.Contains("=") && !x.Contains(":")).ToList();
            var opts = FamilyFile.Options(w.Where(x => x.Contains("=")));
            string v;
            Element made = null;
            switch (w[0].ToLowerInvariant())
            {
                case "units": doc.DisplayUnitSystem = w[1].Equals("metric", StringComparison.OrdinalIgnoreCase) ? DisplayUnit.METRIC : DisplayUnit.IMPERIAL; return;
                case "site":
                    doc.ActiveProjectLocation.SetProjectPosition(XYZ.Zero, new ProjectPosition(D(w[1]), D(w[2]), D(w[3]), D(w[4])));
                    return;
                // Revit's Document has no Add method, and levels there are made with Level.Create.
                // Here a Level is built directly and added under a name and a category.
                case "level": doc.Add(new Level { Elevation = D(w[2]) }, w[1], "Levels"); return;
                case "family":
                    Family f;
                    string fp = Path.Combine(dir, w[1]);
                    if (!doc.LoadFamily(fp, out f)) throw new FormatException("Family file '" + fp + "' not loaded.");
                    return;
                case "duct": made = Duct.Create(doc, null, Type<DuctType>(doc, w[2]).Id, LevelOf(doc, opts), FamilyFile.Point(points[0]), FamilyFile.Point(points[1])); break;
                case "pipe": made = Pipe.Create(doc, null, Type<PipeType>(doc, w[2]).Id, LevelOf(doc, opts), FamilyFile.Point(points[0]), FamilyFile.Point(points[1])); break;
                case "tray": made = CableTray.Create(doc, Type<CableTrayType>(doc, w[2]).Id, FamilyFile.Point(points[0]), FamilyFile.Point(points[1]), LevelOf(doc, opts)); break;
                case "flexduct": made = doc.Create.NewFlexDuct(points.Select(FamilyFile.Point).ToList(), Type<FlexDuctType>(doc, w[2])); break;
                case "flexpipe": made = doc.Create.NewFlexPipe(points.Select(FamilyFile.Point).ToList(), Type<FlexPipeType>(doc, w[2])); break;
                case "instance":
                    var sym = doc.AllElements.OfType<FamilySymbol>().FirstOrDefault(s => s.Family.Name == w[2] && s.Name == w[3])
                        ?? throw new FormatException("No family type '" + w[2] + ": " + w[3] + "'.");
                    var lvl = doc.GetElement(LevelOf(doc, opts)) as Level;
                    var fi = lvl != null ? doc.Create.NewFamilyInstance(FamilyFile.Point(points[0]), sym, lvl, StructuralType.NonStructural)
                        : doc.Create.NewFamilyInstance(FamilyFile.Point(points[0]), sym, StructuralType.NonStructural);
                    XYZ x = opts.TryGetValue("xdir", out v) ? FamilyFile.Point(v).Normalize() : XYZ.BasisX;
                    XYZ z = opts.TryGetValue("zdir", out v) ? FamilyFile.Point(v).Normalize() : XYZ.BasisZ;
                    var tr = fi.GetTransform();
                    tr.BasisX = x; tr.BasisZ = z; tr.BasisY = z.CrossProduct(x);
                    fi.transform = tr;
                    made = fi;
                    break;
                case "routing":
                    var ct = Type<MEPCurveType>(doc, w[1]);
                    var rule = new RoutingPreferenceRule(Symbol(doc, w[3], w[4]).Id, "Model file");
                    rule.AddCriterion(PrimarySizeCriterion.All());
                    ct.RoutingPreferenceManager.AddRule(FamilyFile.Enum<RoutingPreferenceRuleGroupType>(w[2]), rule);
                    return;
                case "traytype":
                    var tt = Type<CableTrayType>(doc, w[1]);
                    typeof(CableTrayType).GetProperty(w[2]).SetValue(tt, Symbol(doc, w[3], w[4]));
                    return;
                case "fitting":
                    var cs = w.Skip(3).Where(x => x.Contains(":")).Select(conn).ToArray();
                    switch (w[2].ToLowerInvariant())
                    {
                        case "elbow": made = doc.Create.NewElbowFitting(cs[0], cs[1]); break;
                        case "union": made = doc.Create.NewUnionFitting(cs[0], cs[1]); break;
                        case "transition": made = doc.Create.NewTransitionFitting(cs[0], cs[1]); break;
                        case "tee": made = doc.Create.NewTeeFitting(cs[0], cs[1], cs[2]); break;
                        case "cross": made = doc.Create.NewCrossFitting(cs[0], cs[1], cs[2], cs[3]); break;
                        default: throw new FormatException("Unknown fitting kind '" + w[2] + "'.");
                    }
                    break;
                case "takeoff": made = doc.Create.NewTakeoffFitting(conn(w[3]), (MEPCurve)el(w[2])); break;
                case "flex":
                    var a = conn(w[4]); var b = conn(w[5]);
                    made = w[2] == "duct" ? (Element)doc.Create.NewFlexDuct(a, b, Type<FlexDuctType>(doc, w[3])) : doc.Create.NewFlexPipe(a, b, Type<FlexPipeType>(doc, w[3]));
                    break;
                case "connect": conn(w[1]).ConnectTo(conn(w[2])); return;
                case "system":
                    var set = new ConnectorSet();
                    foreach (var c in w.Skip(4).Where(x => x.Contains(":") && !x.Contains("="))) set.Insert(conn(c));
                    var bc = opts.TryGetValue("base", out v) ? conn(v) : null;
                    MEPSystem sys = w[2] == "mechanical" ? (MEPSystem)doc.Create.NewMechanicalSystem(bc, set, FamilyFile.Enum<DuctSystemType>(w[3]))
                        : doc.Create.NewPipingSystem(bc, set, FamilyFile.Enum<PipeSystemType>(w[3]));
                    if (opts.TryGetValue("name", out v)) sys.Name = v;
                    labels[w[1]] = sys;
                    return;
                case "param": SetParam(el(w[1]), w[2], w[3]); return;
                case "wall":
                case "ceiling":
                    HostObject h = w[0] == "wall" ? (HostObject)new Wall() : new CeilingAndFloor();
                    XYZ p0 = FamilyFile.Point(points[0]), p1 = FamilyFile.Point(points[1]);
                    h.min = new XYZ(Math.Min(p0.X, p1.X), Math.Min(p0.Y, p1.Y), Math.Min(p0.Z, p1.Z));
                    h.max = new XYZ(Math.Max(p0.X, p1.X), Math.Max(p0.Y, p1.Y), Math.Max(p0.Z, p1.Z));
                    made = doc.Add(h, w[0] == "wall" ? "Wall" : "Ceiling", w[0] == "wall" ? "Walls" : "Ceilings");
                    break;
                default: throw new FormatException("Unknown statement '" + w[0] + "'.");
            }
            labels[w[1]] = made;
            foreach (var o in opts.Where(o => !new[] { "level", "xdir", "zdir", "base", "name" }.Contains(o.Key.ToLowerInvariant())))
                SetParam(made, o.Key, o.Value);
        }

        static double D(string s) => double.Parse(s, inv);

        static void SetParam(Element e, string name, string value)
        {
            var p = e.LookupParameter(name) ?? throw new FormatException("'" + e.Name + "' has no parameter '" + name + "'.");
            switch (p.StorageType)
            {
                case StorageType.Double: p.Set(D(value)); break;
                case StorageType.Integer: p.Set(int.Parse(value, inv)); break;
                case StorageType.String: p.Set(value); break;
                default: throw new FormatException("Parameter '" + name + "' can't be set from the model file.");
            }
        }

        static ElementId LevelOf(Document doc, Dictionary<string, string> opts)
        {
            string v;
            if (!opts.TryGetValue("level", out v)) return ElementId.InvalidElementId;
            return (doc.AllElements.OfType<Level>().FirstOrDefault(l => l.Name == v) ?? throw new FormatException("No level '" + v + "'.")).Id;
        }

        static T Type<T>(Document doc, string name) where T : MEPCurveType
            => doc.AllElements.OfType<T>().FirstOrDefault(t => t.Name == name) ?? throw new FormatException("No " + typeof(T).Name + " '" + name + "'.");

        static FamilySymbol Symbol(Document doc, string family, string symbol)
            => doc.AllElements.OfType<FamilySymbol>().FirstOrDefault(s => s.Family.Name == family && s.Name == symbol)
               ?? throw new FormatException("No family type '" + family + ": " + symbol + "'.");

        /// <summary>One line per element of the model kinds: id, class, names, level, points or origin, sizes and connections.</summary>
        public static IEnumerable<string> Describe(Document doc)
        {
            foreach (var e in doc.AllElements)
            {
                string s;
                if (e is MEPCurve c)
                    s = string.Format("{0} '{1}' level={2} {3}", e.GetType().Name, e.Name, c.ReferenceLevel?.Name, string.Join(" ", c.points))
                        + string.Concat(c.parameterList.Where(p => p.StorageType == StorageType.Double && !p.IsReadOnly && p.AsDouble() != 0)
                            .Select(p => string.Format(inv, " {0}={1:0.####}", p.Definition.Name, p.AsDouble())));
                else if (e is FamilyInstance fi)
                    s = string.Format("FamilyInstance '{0}: {1}' level={2} at {3} x={4}", fi.Symbol.Family.Name, fi.Name, (doc.GetElement(fi.LevelId) as Level)?.Name, fi.transform.Origin, fi.HandOrientation)
                        + string.Concat(fi.parameterList.Where(p => p.StorageType == StorageType.Double).Select(p => string.Format(inv, " {0}={1:0.####}", p.Definition.Name, p.AsDouble())));
                else if (e is MEPSystem sys)
                    s = string.Format("{0} '{1}' members={2}", e.GetType().Name, e.Name, string.Join(",", sys.connectors.Select(x => x.Owner.Id + ":" + x.Id)));
                else continue;
                foreach (var k in e.OwnConnectors.Where(k => k.IsConnected))
                    s += " [" + k.Id + "->" + string.Join(",", k.connected.Select(x => x.Owner.Id + ":" + x.Id)) + "]";
                yield return e.Id + " " + s;
            }
        }
    }
}
