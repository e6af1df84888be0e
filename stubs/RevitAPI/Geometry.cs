// Plain stand-in for the geometry part of the host API (Autodesk.Revit.DB) (points, transforms, lines, solids, faces, meshes) as 006_RVTFabExchange calls it.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;

namespace Autodesk.Revit.DB
{
    /// <summary>A point or vector in feet.</summary>
    public class XYZ
    {
        const double Tolerance = 1e-9;
        public double X { get; }
        public double Y { get; }
        public double Z { get; }
        public XYZ(double x, double y, double z) { X = x; Y = y; Z = z; }
        public static XYZ Zero => new XYZ(0, 0, 0);
        /// <summary>
        /// BasisX, BasisY and BasisZ are internal here, while Revit's XYZ makes them public.
        /// </summary>
        internal static XYZ BasisX => new XYZ(1, 0, 0);
        internal static XYZ BasisY => new XYZ(0, 1, 0);
        internal static XYZ BasisZ => new XYZ(0, 0, 1);
        public double this[int i] => i == 0 ? X : i == 1 ? Y : i == 2 ? Z : throw new ArgumentOutOfRangeException(nameof(i));
        public XYZ Add(XYZ v) => new XYZ(X + v.X, Y + v.Y, Z + v.Z);
        public XYZ Subtract(XYZ v) => new XYZ(X - v.X, Y - v.Y, Z - v.Z);
        public XYZ Multiply(double f) => new XYZ(X * f, Y * f, Z * f);
        internal XYZ Divide(double f) => new XYZ(X / f, Y / f, Z / f);
        public XYZ Negate() => new XYZ(-X, -Y, -Z);
        public double GetLength() => Math.Sqrt(X * X + Y * Y + Z * Z);
        public XYZ Normalize() { double l = GetLength(); return l < Tolerance ? Zero : Divide(l); }
        public double DotProduct(XYZ v) => X * v.X + Y * v.Y + Z * v.Z;
        public XYZ CrossProduct(XYZ v) => new XYZ(Y * v.Z - Z * v.Y, Z * v.X - X * v.Z, X * v.Y - Y * v.X);
        public double DistanceTo(XYZ p) => Subtract(p).GetLength();
        public double AngleTo(XYZ v)
        {
            double d = GetLength() * v.GetLength();
            return d < Tolerance ? 0 : Math.Acos(Math.Max(-1, Math.Min(1, DotProduct(v) / d)));
        }
        public bool IsZeroLength() => GetLength() < Tolerance;
        public bool IsUnitLength() => Math.Abs(GetLength() - 1) < 1e-6;
        public bool IsAlmostEqualTo(XYZ v) => IsAlmostEqualTo(v, 1e-6);
        public bool IsAlmostEqualTo(XYZ v, double tolerance) => DistanceTo(v) <= tolerance;
        public static XYZ operator +(XYZ a, XYZ b) => a.Add(b);
        public static XYZ operator -(XYZ a, XYZ b) => a.Subtract(b);
        public static XYZ operator -(XYZ a) => a.Negate();
        public static XYZ operator *(XYZ a, double f) => a.Multiply(f);
        public static XYZ operator *(double f, XYZ a) => a.Multiply(f);
        public override string ToString() => string.Format(System.Globalization.CultureInfo.InvariantCulture, "({0:0.######}, {1:0.######}, {2:0.######})", X, Y, Z);
    }

    /// <summary>
    /// This UV keeps its two values privately and exposes neither, unlike Revit's UV, whose U and V
    /// properties read them back.
    /// </summary>
    public class UV
    {
        readonly double u, v;
        public UV(double u, double v) { this.u = u; this.v = v; }
    }

    /// <summary>An affine frame: three basis vectors and an origin.</summary>
    public class Transform
    {
        public XYZ BasisX { get; set; } = XYZ.BasisX;
        public XYZ BasisY { get; set; } = XYZ.BasisY;
        public XYZ BasisZ { get; set; } = XYZ.BasisZ;
        public XYZ Origin { get; set; } = XYZ.Zero;
        internal Transform(Transform source) { BasisX = source.BasisX; BasisY = source.BasisY; BasisZ = source.BasisZ; Origin = source.Origin; }
        Transform() { }
        public static Transform Identity => new Transform();
        /// <summary>
        /// CreateTranslation and CreateRotationAtPoint are internal here, while Revit's Transform
        /// makes them public.
        /// </summary>
        internal static Transform CreateTranslation(XYZ v) => new Transform { Origin = v };
        /// <summary>Rotation by angle (radians, right hand) about an axis through point.</summary>
        internal static Transform CreateRotationAtPoint(XYZ axis, double angle, XYZ point)
        {
            XYZ k = axis.Normalize();
            Func<XYZ, XYZ> rot = v => v * Math.Cos(angle) + k.CrossProduct(v) * Math.Sin(angle) + k * (k.DotProduct(v) * (1 - Math.Cos(angle)));
            var t = new Transform { BasisX = rot(XYZ.BasisX), BasisY = rot(XYZ.BasisY), BasisZ = rot(XYZ.BasisZ) };
            t.Origin = point - t.OfVector(point);
            return t;
        }
        public XYZ OfVector(XYZ v) => BasisX * v.X + BasisY * v.Y + BasisZ * v.Z;
        public XYZ OfPoint(XYZ p) => Origin + OfVector(p);
        public Transform Multiply(Transform right) => new Transform { BasisX = OfVector(right.BasisX), BasisY = OfVector(right.BasisY), BasisZ = OfVector(right.BasisZ), Origin = OfPoint(right.Origin) };
        double Determinant => BasisX.DotProduct(BasisY.CrossProduct(BasisZ));
        public Transform Inverse
        {
            get
            {
                double det = Determinant;
                if (Math.Abs(det) < 1e-12) throw new InvalidOperationException("The transform is not invertible.");
                // rows of the inverse are the cross products of the columns divided by the determinant
                XYZ r0 = BasisY.CrossProduct(BasisZ).Divide(det), r1 = BasisZ.CrossProduct(BasisX).Divide(det), r2 = BasisX.CrossProduct(BasisY).Divide(det);
                var t = new Transform { BasisX = new XYZ(r0.X, r1.X, r2.X), BasisY = new XYZ(r0.Y, r1.Y, r2.Y), BasisZ = new XYZ(r0.Z, r1.Z, r2.Z) };
                t.Origin = -t.OfVector(Origin);
                return t;
            }
        }
    }

    public abstract class GeometryObject
    {
        internal abstract GeometryObject Transformed(Transform t);
    }

    public abstract class Curve : GeometryObject
    {
        public abstract XYZ GetEndPoint(int index);
    }

    public class Line : Curve
    {
        readonly XYZ p0, p1;
        readonly bool bound;
        Line(XYZ a, XYZ b, bool isBound) { p0 = a; p1 = b; bound = isBound; }
        internal static Line CreateBound(XYZ a, XYZ b)
        {
            // Only ends closer than 1e-6 ft are refused here; Revit refuses any line shorter than
            // the application's short curve tolerance, which is larger, and throws its own
            // ArgumentsInconsistentException.
            if (a.IsAlmostEqualTo(b)) throw new Exceptions.ArgumentException("The end points are too close to each other.");
            return new Line(a, b, true);
        }
        public static Line CreateUnbound(XYZ origin, XYZ direction) => new Line(origin, origin + direction.Normalize(), false);
        public XYZ Origin => p0;
        public XYZ Direction => (p1 - p0).Normalize();
        public override XYZ GetEndPoint(int index)
        {
            if (!bound) throw new InvalidOperationException("An unbound line has no end points.");
            return index == 0 ? p0 : p1;
        }
        internal override GeometryObject Transformed(Transform t) => new Line(t.OfPoint(p0), t.OfPoint(p1), bound);
    }

    public class Outline
    {
        internal XYZ MinimumPoint, MaximumPoint;
        public Outline(XYZ minimumPoint, XYZ maximumPoint) { MinimumPoint = minimumPoint; MaximumPoint = maximumPoint; }
        internal bool Intersects(Outline o) => MinimumPoint.X <= o.MaximumPoint.X && o.MinimumPoint.X <= MaximumPoint.X
            && MinimumPoint.Y <= o.MaximumPoint.Y && o.MinimumPoint.Y <= MaximumPoint.Y && MinimumPoint.Z <= o.MaximumPoint.Z && o.MinimumPoint.Z <= MaximumPoint.Z;
        internal bool Contains(Outline o) => o.MinimumPoint.X >= MinimumPoint.X && o.MaximumPoint.X <= MaximumPoint.X
            && o.MinimumPoint.Y >= MinimumPoint.Y && o.MaximumPoint.Y <= MaximumPoint.Y && o.MinimumPoint.Z >= MinimumPoint.Z && o.MaximumPoint.Z <= MaximumPoint.Z;
    }

    /// <summary>
    /// This enum starts at Coarse = 0 and has no Undefined member, while Revit's ViewDetailLevel
    /// has Undefined as 0, so a value cast from a number means a different level here.
    /// </summary>
    public enum ViewDetailLevel { Coarse, Medium, Fine }

    public class Options
    {
        public bool ComputeReferences { get; set; }
        public ViewDetailLevel DetailLevel { get; set; } = ViewDetailLevel.Medium;
    }

    /// <summary>The geometry of one element: solids, curves and instances of symbol geometry.</summary>
    public class GeometryElement : GeometryObject, IEnumerable<GeometryObject>
    {
        readonly List<GeometryObject> objects;
        internal GeometryElement(IEnumerable<GeometryObject> items) { objects = items.ToList(); }
        public IEnumerator<GeometryObject> GetEnumerator() => objects.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
        /// <summary>A copy with every object moved by the transform and instances flattened into their solids.</summary>
        public GeometryElement GetTransformed(Transform transform)
        {
            var list = new List<GeometryObject>();
            foreach (var o in objects)
            {
                if (o is GeometryInstance gi) list.AddRange(gi.SymbolGeometry.GetTransformed(transform.Multiply(gi.Transform)));
                else list.Add(o.Transformed(transform));
            }
            return new GeometryElement(list);
        }
        internal override GeometryObject Transformed(Transform t) => GetTransformed(t);
    }

    /// <summary>An instance of a family symbol's geometry placed by a transform.</summary>
    public class GeometryInstance : GeometryObject
    {
        readonly Transform transform;
        internal GeometryInstance(Transform t, GeometryElement symbolGeometry) { transform = t; SymbolGeometry = symbolGeometry; }
        /// <summary>A copy each time, so a caller changing it changes nothing here.</summary>
        public Transform Transform => new Transform(transform);
        /// <summary>
        /// Revit's GeometryInstance also offers GetSymbolGeometry and GetInstanceGeometry, which
        /// this class lacks.
        /// </summary>
        public GeometryElement SymbolGeometry { get; }
        internal override GeometryObject Transformed(Transform t) => new GeometryInstance(t.Multiply(transform), SymbolGeometry);
    }

    /// <summary>A closed polyhedron made of planar polygon faces.</summary>
    public class Solid : GeometryObject
    {
        internal readonly List<PlanarFace> faces;
        internal Solid(IEnumerable<PlanarFace> f) { faces = f.ToList(); foreach (var face in faces) face.solid = this; }
        public FaceArray Faces => new FaceArray(faces);
        internal override GeometryObject Transformed(Transform t) => new Solid(faces.Select(f => new PlanarFace(f.points.Select(t.OfPoint).ToList())));

        /// <summary>A box between two corners in the given frame.</summary>
        internal static Solid Box(Transform frame, XYZ min, XYZ max)
        {
            var c = new XYZ[8];
            for (int i = 0; i < 8; i++)
                c[i] = frame.OfPoint(new XYZ((i & 1) == 0 ? min.X : max.X, (i & 2) == 0 ? min.Y : max.Y, (i & 4) == 0 ? min.Z : max.Z));
            int[][] quads = { new[] { 0, 2, 3, 1 }, new[] { 4, 5, 7, 6 }, new[] { 0, 1, 5, 4 }, new[] { 2, 6, 7, 3 }, new[] { 0, 4, 6, 2 }, new[] { 1, 3, 7, 5 } };
            return new Solid(quads.Select(q => new PlanarFace(q.Select(i => c[i]).ToList())));
        }

        /// <summary>A prism along a segment: a circle (n-gon) or a width x height rectangle across it.</summary>
        internal static Solid Prism(XYZ start, XYZ end, XYZ widthDir, double width, double height, bool round)
        {
            XYZ d = (end - start).Normalize(), w = widthDir.Normalize(), h = d.CrossProduct(w);
            var ring = new List<XYZ>();
            // A round section becomes a 12-sided polygon, so a round solid here has only planar
            // faces, where a Revit round duct or pipe solid has cylindrical faces.
            if (round)
                for (int i = 0; i < 12; i++)
                {
                    double a = 2 * Math.PI * i / 12;
                    ring.Add(w * (Math.Cos(a) * width / 2) + h * (Math.Sin(a) * width / 2));
                }
            else
                ring.AddRange(new[] { w * (-width / 2) + h * (-height / 2), w * (width / 2) + h * (-height / 2), w * (width / 2) + h * (height / 2), w * (-width / 2) + h * (height / 2) });
            int n = ring.Count;
            var faces = new List<PlanarFace>
            {
                new PlanarFace(ring.Select(p => start + p).Reverse().ToList()),
                new PlanarFace(ring.Select(p => end + p).ToList())
            };
            for (int i = 0; i < n; i++)
                faces.Add(new PlanarFace(new List<XYZ> { start + ring[i], start + ring[(i + 1) % n], end + ring[(i + 1) % n], end + ring[i] }));
            return new Solid(faces);
        }
    }

    /// <summary>
    /// Only enumeration is offered here; Revit's FaceArray also has Size, IsEmpty and an indexer.
    /// </summary>
    public class FaceArray : IEnumerable
    {
        readonly List<PlanarFace> faces;
        internal FaceArray(List<PlanarFace> f) { faces = f; }
        public IEnumerator GetEnumerator() => faces.GetEnumerator();
    }

    public abstract class Face : GeometryObject
    {
        public abstract double Area { get; }
        internal Reference Reference;
        /// <summary>Splits the face into triangles.</summary>
        public abstract Mesh Triangulate();
    }

    /// <summary>A convex planar polygon, its points counter-clockwise seen from outside.</summary>
    public class PlanarFace : Face
    {
        internal readonly List<XYZ> points;
        internal Solid solid;
        internal PlanarFace(List<XYZ> pts) { points = pts; }
        public XYZ FaceNormal => (points[1] - points[0]).CrossProduct(points[2] - points[0]).Normalize();
        public override double Area
        {
            get { double a = 0; for (int i = 1; i + 1 < points.Count; i++) a += (points[i] - points[0]).CrossProduct(points[i + 1] - points[0]).GetLength() / 2; return a; }
        }
        public override Mesh Triangulate()
        {
            var tris = new List<int[]>();
            for (int i = 1; i + 1 < points.Count; i++) tris.Add(new[] { 0, i, i + 1 });
            return new Mesh(points.ToList(), tris);
        }
        internal override GeometryObject Transformed(Transform t) => new PlanarFace(points.Select(t.OfPoint).ToList());

        /// <summary>Distance along the ray to the face, or -1 when the ray misses it.</summary>
        internal double Intersect(XYZ origin, XYZ dir)
        {
            XYZ n = FaceNormal;
            double den = n.DotProduct(dir);
            if (Math.Abs(den) < 1e-12) return -1;
            double t = n.DotProduct(points[0] - origin) / den;
            if (t < 0) return -1;
            XYZ p = origin + dir * t;
            for (int i = 0; i < points.Count; i++)
                if ((points[(i + 1) % points.Count] - points[i]).CrossProduct(p - points[i]).DotProduct(n) < -1e-9) return -1;
            return t;
        }
    }

    /// <summary>The side of a cylinder: origin on the axis, two radius vectors, a height along the axis.</summary>
    public class CylindricalFace : Face
    {
        readonly XYZ r0, r1;
        readonly double height;
        internal CylindricalFace(XYZ origin, XYZ axis, XYZ radius0, XYZ radius1, double h) { Origin = origin; Axis = axis; r0 = radius0; r1 = radius1; height = h; }
        public XYZ Origin { get; }
        public XYZ Axis { get; }
        public XYZ get_Radius(int index) => index == 0 ? r0 : r1;
        /// <summary>
        /// The area here is always a full turn, 2πrh with r the length of the first radius vector:
        /// r = 0.5 and h = 2 give about 6.283. A Revit cylindrical face may span only part of a
        /// turn and reports the area within its edges.
        /// </summary>
        public override double Area => 2 * Math.PI * r0.GetLength() * height;
        public override Mesh Triangulate()
        {
            var v = new List<XYZ>(); var t = new List<int[]>();
            // A fixed 12 segments are used here; Revit's Face also has a Triangulate overload that
            // takes a level of detail.
            for (int i = 0; i < 12; i++)
            {
                double a = 2 * Math.PI * i / 12;
                XYZ p = Origin + r0 * Math.Cos(a) + r1 * Math.Sin(a);
                v.Add(p); v.Add(p + Axis.Normalize() * height);
                int j = (i + 1) % 12;
                t.Add(new[] { 2 * i, 2 * j, 2 * j + 1 }); t.Add(new[] { 2 * i, 2 * j + 1, 2 * i + 1 });
            }
            return new Mesh(v, t);
        }
        internal override GeometryObject Transformed(Transform t) => new CylindricalFace(t.OfPoint(Origin), t.OfVector(Axis), t.OfVector(r0), t.OfVector(r1), height);
    }

    /// <summary>A triangle mesh: shared vertices and index triples.</summary>
    public class Mesh : GeometryObject
    {
        readonly List<XYZ> vertices;
        readonly List<int[]> triangles;
        internal Mesh(List<XYZ> v, List<int[]> t) { vertices = v; triangles = t; }
        public IList<XYZ> Vertices => vertices;
        public int NumTriangles => triangles.Count;
        public MeshTriangle get_Triangle(int index) => new MeshTriangle(this, triangles[index]);
        internal override GeometryObject Transformed(Transform t) => new Mesh(vertices.Select(t.OfPoint).ToList(), triangles);
    }

    public class MeshTriangle
    {
        readonly Mesh mesh;
        readonly int[] idx;
        internal MeshTriangle(Mesh m, int[] i) { mesh = m; idx = i; }
        /// <summary>
        /// This returns int, while Revit's get_Index returns uint, and Revit's MeshTriangle also
        /// has get_Vertex.
        /// </summary>
        public int get_Index(int corner) => idx[corner];
    }

    public abstract class Location
    {
        internal Element element;
        internal bool Move(XYZ translation) { element.TransformBy(Transform.CreateTranslation(translation)); return true; }
        /// <summary>Turns the element about the axis by angle radians.</summary>
        public bool Rotate(Line axis, double angle) { element.TransformBy(Transform.CreateRotationAtPoint(axis.Direction, angle, axis.Origin)); return true; }
    }

    public class LocationPoint : Location
    {
        public XYZ Point => ((FamilyInstance)element).transform.Origin;
    }

    public class LocationCurve : Location
    {
        public Curve Curve
        {
            get { var c = (MEPCurve)element; return Line.CreateBound(c.Start, c.End); }
            set { ((MEPCurve)element).SetEnds(value.GetEndPoint(0), value.GetEndPoint(1)); }
        }
    }

    public static class ElementTransformUtils
    {
        public static void MoveElement(Document document, ElementId elementId, XYZ translation)
            => document.GetElement(elementId).Location.Move(translation);
        public static void RotateElement(Document document, ElementId elementId, Line axis, double angle)
            => document.GetElement(elementId).Location.Rotate(axis, angle);
    }
}
