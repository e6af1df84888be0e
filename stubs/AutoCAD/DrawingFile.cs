// Reader of the host stand-in's own plain drawing format (see sample-drawing.txt for the layout).
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Autodesk.Aec.Building.DatabaseServices;
using Autodesk.Aec.Building.Elec.DatabaseServices;
using Autodesk.Aec.Building.Hvac.DatabaseServices;
using Autodesk.Aec.Building.Piping.DatabaseServices;

namespace CadHost
{
    /// <summary>
    /// A drawing is a list of objects. Each starts with its DXF class name in brackets, followed by
    /// "Key = value" lines; '#' starts a comment. Vectors are "x,y,z"; connector and field values
    /// are separated by ';'.
    /// </summary>
    internal static class DrawingFile
    {
        private static readonly Dictionary<string, Func<Entity>> Classes = new Dictionary<string, Func<Entity>>(StringComparer.OrdinalIgnoreCase)
        {
            { "AECB_DUCT", () => new Duct() },
            { "AECB_DUCTFITTING", () => new DuctFitting() },
            { "AECB_DUCTFLEX", () => new DuctFlex() },
            { "AECB_MVPART", () => new MultiViewPart() },
            { "AECB_PIPE", () => new Pipe() },
            { "AECB_PIPEFITTING", () => new PipeFitting() },
            { "AECB_PIPEFLEX", () => new PipeFlex() },
            { "AECB_CABLETRAY", () => new CableTray() },
            { "AECB_CABLETRAYFITTING", () => new CableTrayFitting() },
            { "AECB_CONDUIT", () => new Conduit() },
            { "AECB_CONDUITFITTING", () => new ConduitFitting() },
        };

        public static Database Load(string path)
        {
            Database db = new Database();
            Entity current = null;
            Point3d origin = new Point3d(0, 0, 0);
            Vector3d xAxis = new Vector3d(1, 0, 0), yAxis = new Vector3d(0, 1, 0);
            int lineNo = 0;

            foreach (string raw in File.ReadAllLines(path))
            {
                lineNo++;
                string line = raw.Split('#')[0].Trim();
                if (line.Length == 0)
                    continue;
                try
                {
                    if (line.StartsWith("[") && line.EndsWith("]"))
                    {
                        string dxfName = line.Substring(1, line.Length - 2).Trim();
                        Func<Entity> create;
                        current = Classes.TryGetValue(dxfName, out create) ? create() : new Entity();
                        current.DxfName = dxfName;
                        db.Add(current);
                        origin = new Point3d(0, 0, 0);
                        xAxis = new Vector3d(1, 0, 0);
                        yAxis = new Vector3d(0, 1, 0);
                        continue;
                    }
                    int eq = line.IndexOf('=');
                    if (current == null || eq < 0)
                        throw new FormatException("expected [CLASS] or Key = value");
                    string key = line.Substring(0, eq).Trim();
                    string value = line.Substring(eq + 1).Trim();

                    if (key == "Hyperlink")
                    {
                        current.Hyperlinks.Add(new HyperLink { DisplayString = value });
                        continue;
                    }
                    Member m = (Member)current;
                    string[] parts = value.Split(';');
                    switch (key)
                    {
                        case "PartType": m.PartType = value; break;
                        case "PartSubType": m.PartSubType = value; break;
                        case "System": m.SystemName = value; break;
                        case "Insulation": m.InsulationThickness = Number(value); break;
                        case "Lining": m.LiningThickness = Number(value); break;
                        case "Origin": origin = Point(value); break;
                        case "XAxis": xAxis = Vector(value); break;
                        case "YAxis": yAxis = Vector(value); break;
                        case "Point":
                            if (m is DuctFlex) ((DuctFlex)m).Coordinates.Add(Point(value));
                            else ((PipeFlex)m).Coordinates.Add(Point(value));
                            break;
                        case "Connector":
                        case "CurveConnector":
                            AddConnector(db, m, key == "CurveConnector", parts);
                            break;
                        case "Field":
                            m.PartData.DataFields.Add(Field(parts));
                            break;
                        default:
                            throw new FormatException("unknown key " + key);
                    }
                    m.GeoEcs = new Matrix3d(new CoordinateSystem3d(origin, xAxis, yAxis));
                }
                catch (Exception ex)
                {
                    throw new InvalidDataException(path + "(" + lineNo + "): " + ex.Message, ex);
                }
            }
            return db;
        }

        /// <summary>
        /// node; point; direction; width axis [; shape; width; height]. Without the profile part
        /// the connector has no profile.
        /// </summary>
        private static void AddConnector(Database db, Member m, bool isCurve, string[] parts)
        {
            LayoutNode node = new LayoutNode
            {
                Id = int.Parse(parts[0].Trim(), CultureInfo.InvariantCulture),
                Point = Point(parts[1]),
                Direction = Vector(parts[2]),
                WidthAxis = Vector(parts[3])
            };
            m.LayoutNodes.Add(node);
            ObjectId profileId = default(ObjectId);
            if (parts.Length > 4)
            {
                profileId = db.Add(new ProfileDefinition
                {
                    ProfileShape = parts[4].Trim(),
                    NominalWidth = Number(parts[5]),
                    NominalHeight = Number(parts[6])
                });
            }
            m.ConnectionComponentMembers.Add(new ConnectionComponentMember
            {
                NodeId = node.Id,
                IsCurveConnector = isCurve,
                ProfileId = profileId,
                Point = node.Point
            });
        }

        /// <summary>type; description; value</summary>
        private static DataField Field(string[] parts)
        {
            DataField f = new DataField
            {
                Type = (CatalogDataType)Enum.Parse(typeof(CatalogDataType), parts[0].Trim()),
                Description = parts[1].Trim()
            };
            string v = parts[2].Trim();
            switch (f.Type)
            {
                case CatalogDataType.Boolean: f.ValueBoolean = bool.Parse(v); break;
                case CatalogDataType.Number: f.ValueDouble = Number(v); break;
                case CatalogDataType.Int: f.ValueInteger = int.Parse(v, CultureInfo.InvariantCulture); break;
                default: f.ValueString = v; break;
            }
            return f;
        }

        private static double Number(string s)
        {
            return double.Parse(s.Trim(), CultureInfo.InvariantCulture);
        }

        private static Point3d Point(string s)
        {
            Vector3d v = Vector(s);
            return new Point3d(v.X, v.Y, v.Z);
        }

        private static Vector3d Vector(string s)
        {
            string[] c = s.Split(',');
            if (c.Length != 3)
                throw new FormatException("expected x,y,z: " + s);
            return new Vector3d(Number(c[0]), Number(c[1]), Number(c[2]));
        }
    }
}
