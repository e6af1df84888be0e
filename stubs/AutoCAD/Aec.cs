// Stand-in of the CAD host's MEP object model: parts (members) with connectors, layout nodes, profiles, system name, insulation and catalogue data.
using System.Collections.Generic;
using System.Linq;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;

namespace Autodesk.Aec.DatabaseServices
{
    public class Geo : Entity
    {
        /// <summary>The part's placement coordinate system.</summary>
        public Matrix3d GeoEcs { get; set; }
    }
}

namespace Autodesk.Aec.Building.DatabaseServices
{
    public enum CatalogDataType
    {
        Boolean,
        Number,
        Int,
        String
    }

    public class DataField
    {
        public string Description { get; set; }
        public CatalogDataType Type { get; set; }
        public bool ValueBoolean { get; set; }
        public double ValueDouble { get; set; }
        public int ValueInteger { get; set; }
        public string ValueString { get; set; }
    }

    public class DataRecord
    {
        public List<DataField> DataFields { get; } = new List<DataField>();
    }

    public class ProfileDefinition : DBObject
    {
        /// <summary>Shape name, e.g. Rectangular, Round or Oval.</summary>
        public string ProfileShape { get; set; }
        public double NominalWidth { get; set; }
        public double NominalHeight { get; set; }
    }

    public class ConnectionComponentMember
    {
        public int NodeId { get; set; }
        public bool IsCurveConnector { get; set; }
        /// <summary>Null when the connector has no profile.</summary>
        public ObjectId ProfileId { get; set; }
        public Point3d Point { get; set; }
    }

    public class ConnectionComponentMemberCollection
    {
        private readonly List<ConnectionComponentMember> members = new List<ConnectionComponentMember>();
        public int Count { get { return members.Count; } }
        public ConnectionComponentMember this[int index] { get { return members[index]; } }
        internal void Add(ConnectionComponentMember member) { members.Add(member); }
    }

    /// <summary>
    /// A layout node: where a connector sits on the part, its outward direction and its width axis.
    /// </summary>
    internal class LayoutNode
    {
        public int Id;
        public Point3d Point;
        public Vector3d Direction;
        public Vector3d WidthAxis;
    }

    public class Member : Autodesk.Aec.DatabaseServices.Geo
    {
        internal readonly List<LayoutNode> LayoutNodes = new List<LayoutNode>();
        internal readonly DataRecord PartData = new DataRecord();

        public string PartType { get; set; }
        public string PartSubType { get; set; }
        /// <summary>Name of the MEP system the part belongs to.</summary>
        public string SystemName { get; set; }
        public double InsulationThickness { get; set; }
        public double LiningThickness { get; set; }
        public ConnectionComponentMemberCollection ConnectionComponentMembers { get; } = new ConnectionComponentMemberCollection();

        /// <summary>The direction of the layout node nearest to the point.</summary>
        public Vector3d GetLayoutNodeDirectionAtPoint(Point3d point)
        {
            return LayoutNodes.OrderBy(n => n.Point.DistanceTo(point)).First().Direction;
        }

        /// <summary>The node's frame: origin at the node, X along its direction, Y along its width axis.</summary>
        public Matrix3d GetLayoutNodeCoordinateSystem(int nodeId)
        {
            LayoutNode node = LayoutNodes.First(n => n.Id == nodeId);
            return new Matrix3d(new CoordinateSystem3d(node.Point, node.Direction, node.WidthAxis));
        }
    }

    public class MultiViewPart : Member
    {
    }
}

namespace Autodesk.Aec.Building.ApplicationServices
{
    using Autodesk.Aec.Building.DatabaseServices;

    public static class PartManager
    {
        /// <summary>The part's catalogue data record.</summary>
        public static DataRecord GetPartData(Member member)
        {
            return member.PartData;
        }
    }
}

namespace Autodesk.Aec.Building.Hvac.DatabaseServices
{
    using Autodesk.Aec.Building.DatabaseServices;

    public class Duct : Member { }
    public class DuctFitting : Member { }
    public class DuctFlex : Member
    {
        public Point3dCollection Coordinates { get; } = new Point3dCollection();
    }
}

namespace Autodesk.Aec.Building.Piping.DatabaseServices
{
    using Autodesk.Aec.Building.DatabaseServices;

    public class Pipe : Member { }
    public class PipeFitting : Member { }
    public class PipeFlex : Member
    {
        public Point3dCollection Coordinates { get; } = new Point3dCollection();
    }
}

namespace Autodesk.Aec.Building.Elec.DatabaseServices
{
    using Autodesk.Aec.Building.DatabaseServices;

    public class CableTray : Member { }
    public class CableTrayFitting : Member { }
    public class Conduit : Member { }
    public class ConduitFitting : Member { }
}
