// Stand-in of the CAD host's geometry types that the plug-in reads (points, vectors, coordinate systems).
using System.Collections.Generic;

namespace Autodesk.AutoCAD.Geometry
{
    public struct Vector3d
    {
        public Vector3d(double x, double y, double z) { X = x; Y = y; Z = z; }
        public double X { get; }
        public double Y { get; }
        public double Z { get; }

        public Vector3d CrossProduct(Vector3d v)
        {
            return new Vector3d(Y * v.Z - Z * v.Y, Z * v.X - X * v.Z, X * v.Y - Y * v.X);
        }
    }

    public struct Point3d
    {
        public Point3d(double x, double y, double z) { X = x; Y = y; Z = z; }
        public double X { get; }
        public double Y { get; }
        public double Z { get; }

        public Vector3d GetAsVector()
        {
            return new Vector3d(X, Y, Z);
        }

        public double DistanceTo(Point3d p)
        {
            double dx = X - p.X, dy = Y - p.Y, dz = Z - p.Z;
            return System.Math.Sqrt(dx * dx + dy * dy + dz * dz);
        }
    }

    public struct CoordinateSystem3d
    {
        public CoordinateSystem3d(Point3d origin, Vector3d xAxis, Vector3d yAxis)
        {
            Origin = origin;
            Xaxis = xAxis;
            Yaxis = yAxis;
            Zaxis = xAxis.CrossProduct(yAxis);
        }
        public Point3d Origin { get; }
        public Vector3d Xaxis { get; }
        public Vector3d Yaxis { get; }
        public Vector3d Zaxis { get; }
    }

    /// <summary>
    /// A placement transform, kept as the coordinate system it maps the world axes to.
    /// </summary>
    public struct Matrix3d
    {
        public Matrix3d(CoordinateSystem3d cs) { CoordinateSystem3d = cs; }
        public CoordinateSystem3d CoordinateSystem3d { get; }
    }

    /// <summary>
    /// Add returns nothing here, unlike AutoCAD's Point3dCollection, whose Add returns the index of
    /// the new point.
    /// </summary>
    public class Point3dCollection
    {
        private readonly List<Point3d> points = new List<Point3d>();
        public int Count { get { return points.Count; } }
        public Point3d this[int index] { get { return points[index]; } }
        public void Add(Point3d p) { points.Add(p); }
    }
}
