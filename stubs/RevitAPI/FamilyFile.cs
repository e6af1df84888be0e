// The stand-in's own plain text family file (.rfa here): reader used by Document.LoadFamily.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text;
using Autodesk.Revit.DB;

namespace StandInHost
{
    /// <summary>
    /// A family file, one statement a line, '#' starts a comment, "quoted" words may hold spaces:
    ///   family "Name"                   category "Duct Fittings"        parttype Elbow        host 0
    ///   param instance|type "Name" Group ParameterType value   (Group: Dimensions, Insulation, IdentityData, Other or a number)
    ///   connector Domain Shape x,y,z dx,dy,dz [xdir=x,y,z] [diameter=v|@Param] [width=..] [height=..] [flow=In|Out] [system=SupplyAir]
    ///   box x,y,z x,y,z
    ///   symbol "Name" [Param=value ...]
    /// Lengths are in feet, angles in radians.
    /// </summary>
    public static class FamilyFile
    {
        public class ParamDef
        {
            public string Name; public bool IsInstance; public BuiltInParameterGroup Group; public ParameterType Type; public StorageType Storage; public object Value;
        }

        public class ConnectorDef
        {
            public Domain Domain; public ConnectorProfileType Shape; public XYZ Origin, Direction, WidthDirection;
            public string Diameter, Width, Height, System; public FlowDirectionType Flow; public ConnectorType Type = ConnectorType.End;
            public ConnectorDef Clone() => (ConnectorDef)MemberwiseClone();
        }

        public class FamilyDef
        {
            public string Name, Category = "Generic Models"; public PartType PartType; public int Host;
            public List<ParamDef> Parameters = new List<ParamDef>();
            public List<ConnectorDef> Connectors = new List<ConnectorDef>();
            public List<XYZ[]> Boxes = new List<XYZ[]>();
            public Dictionary<string, Dictionary<string, string>> Symbols = new Dictionary<string, Dictionary<string, string>>();
        }

        static readonly Dictionary<string, int> groups = new Dictionary<string, int>(StringComparer.OrdinalIgnoreCase)
        {
            { "Dimensions", -5000101 }, { "Insulation", -5000188 }, { "IdentityData", (int)BuiltInParameterGroup.PG_IDENTITY_DATA }, { "Other", -1 },
        };

        public static BuiltInParameterGroup Group(string s)
        {
            int g;
            if (groups.TryGetValue(s, out g) || int.TryParse(s, NumberStyles.Integer, CultureInfo.InvariantCulture, out g)) return (BuiltInParameterGroup)g;
            throw new FormatException("Unknown parameter group '" + s + "'.");
        }

        public static StorageType StorageOf(ParameterType t)
            => t == ParameterType.Text ? StorageType.String : t == ParameterType.Integer || t == ParameterType.YesNo ? StorageType.Integer : StorageType.Double;

        public static object Convert(string s, StorageType st)
        {
            switch (st)
            {
                case StorageType.Double: return double.Parse(s, CultureInfo.InvariantCulture);
                case StorageType.Integer: return int.Parse(s, CultureInfo.InvariantCulture);
                default: return s;
            }
        }

        public static XYZ Point(string s)
        {
            var p = s.Split(',').Select(v => double.Parse(v, CultureInfo.InvariantCulture)).ToArray();
            if (p.Length != 3) throw new FormatException("A point needs x,y,z: '" + s + "'.");
            return new XYZ(p[0], p[1], p[2]);
        }

        public static T Enum<T>(string s) where T : struct
        {
            T v;
            if (!System.Enum.TryParse(s, true, out v)) throw new FormatException("Unknown " + typeof(T).Name + " '" + s + "'.");
            return v;
        }

        /// <summary>Splits a line into words; "quoted" words keep their spaces; '#' outside quotes ends the line.</summary>
        public static List<string> Words(string line)
        {
            var words = new List<string>();
            var sb = new StringBuilder();
            bool quoted = false, any = false;
            foreach (char ch in line)
            {
                if (ch == '"') { quoted = !quoted; any = true; continue; }
                if (!quoted && ch == '#') break;
                if (!quoted && char.IsWhiteSpace(ch)) { if (any) words.Add(sb.ToString()); sb.Clear(); any = false; continue; }
                sb.Append(ch); any = true;
            }
            if (any) words.Add(sb.ToString());
            return words;
        }

        /// <summary>Splits key=value words off a word list.</summary>
        public static Dictionary<string, string> Options(IEnumerable<string> words)
        {
            var d = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
            foreach (var w in words)
            {
                int i = w.IndexOf('=');
                if (i <= 0) throw new FormatException("Expected name=value: '" + w + "'.");
                d[w.Substring(0, i)] = w.Substring(i + 1);
            }
            return d;
        }

        /// <summary>
        /// Revit's own .rfa files are binary and cannot be read by this reader, which takes only
        /// the text statements listed above and turns a malformed statement into a FormatException
        /// naming the path and line.
        /// </summary>
        public static FamilyDef Read(string path)
        {
            // The family name starts as the file name, as Revit names a loaded family after its
            // file, but a family statement later in the file replaces it here.
            var def = new FamilyDef { Name = Path.GetFileNameWithoutExtension(path) };
            int n = 0;
            foreach (var line in File.ReadAllLines(path))
            {
                n++;
                var w = Words(line);
                if (w.Count == 0) continue;
                try
                {
                    switch (w[0].ToLowerInvariant())
                    {
                        case "family": def.Name = w[1]; break;
                        case "category": def.Category = w[1]; break;
                        case "parttype": def.PartType = Enum<PartType>(w[1]); break;
                        case "host": def.Host = int.Parse(w[1], CultureInfo.InvariantCulture); break;
                        case "param":
                            var t = Enum<ParameterType>(w[4]);
                            var st = StorageOf(t);
                            def.Parameters.Add(new ParamDef { IsInstance = w[1] == "instance", Name = w[2], Group = Group(w[3]), Type = t, Storage = st, Value = Convert(w[5], st) });
                            break;
                        case "connector":
                            var o = Options(w.Skip(5));
                            var c = new ConnectorDef
                            {
                                Domain = Enum<Domain>(w[1].StartsWith("Domain", StringComparison.OrdinalIgnoreCase) ? w[1] : "Domain" + w[1]),
                                Shape = Enum<ConnectorProfileType>(w[2]), Origin = Point(w[3]), Direction = Point(w[4]).Normalize(),
                            };
                            string v;
                            c.WidthDirection = o.TryGetValue("xdir", out v) ? Point(v) : MEPCurve.Perpendicular(c.Direction);
                            c.Diameter = o.TryGetValue("diameter", out v) ? v : null;
                            c.Width = o.TryGetValue("width", out v) ? v : null;
                            c.Height = o.TryGetValue("height", out v) ? v : null;
                            c.System = o.TryGetValue("system", out v) ? v : null;
                            c.Flow = o.TryGetValue("flow", out v) ? Enum<FlowDirectionType>(v) : FlowDirectionType.Bidirectional;
                            def.Connectors.Add(c);
                            break;
                        case "box": def.Boxes.Add(new[] { Point(w[1]), Point(w[2]) }); break;
                        case "symbol": def.Symbols[w[1]] = Options(w.Skip(2)); break;
                        default: throw new FormatException("Unknown statement '" + w[0] + "'.");
                    }
                }
                catch (Exception e) when (e is FormatException || e is ArgumentOutOfRangeException || e is OverflowException)
                {
                    throw new FormatException(string.Format("{0} line {1}: {2}", path, n, e.Message), e);
                }
            }
            if (def.Symbols.Count == 0) def.Symbols[def.Name] = new Dictionary<string, string>();
            return def;
        }
    }
}
