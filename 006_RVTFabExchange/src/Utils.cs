using System;
using System.Collections.Generic;
using Autodesk.Revit.DB;
using Autodesk.Revit.DB.Mechanical;
using Autodesk.Revit.DB.Plumbing;
using Autodesk.Revit.UI;
using System.Windows.Forms;

namespace RVTFabExchange
{
    /// <summary>
    /// Pairs a label for lists with the full name and Type of a Revit MEP curve type.
    /// </summary>
    public class MEPCurveTypeItem
    {
        #region Class Implementation

        public MEPCurveTypeItem(string displayName, string typeName, Type type)
        {
            DisplayName = displayName;
            TypeName = typeName;
            Type = type;
        }

        public string DisplayName { get; set; }
        public string TypeName { get; set; }
        public Type Type { get; set; }

        #endregion
    }

    /// <summary>
    /// Couples a display name with a DimType. ToString returns the name, so list controls show it.
    /// </summary>
    public class DimTypeItem
    {
        #region Class Implementation

        public DimTypeItem(string name, DimType type)
        {
            Name = name;
            Type = type;
        }

        #endregion

        #region Instance Proprties & Indexers

        public string Name { get; set; }
        public DimType Type { get; set; }

        #endregion

        #region Instance Methods

        /// <summary>
        /// Returns the description of this instance.
        /// </summary>
        /// <returns></returns>
        public override string ToString()
        {
            return Name;
        }

        #endregion
    }

    public class DimTypeItemList : List<DimTypeItem>
    {
        #region Instance Methods

        /// <summary>
        /// Returns a type list item based on the supplied dimension type.
        /// </summary>
        /// <param name="dimType"></param>
        /// <returns></returns>
        public DimTypeItem GetTypeItem(DimType dimType)
        {
            // Find returns the first match, or null when no item has this type.
            return Find(delegate(DimTypeItem x) { return x.Type == dimType; });
        }

        /// <summary>
        /// Returns a type list item based on the supplied dimension type, expressed as a string.
        /// </summary>
        /// <param name="dimType"></param>
        /// <returns></returns>
        public DimTypeItem GetTypeItem(string dimType)
        {
            // The match is exact and case-sensitive on Name.
            return Find(delegate(DimTypeItem x) { return x.Name == dimType; });
        }

        /// <summary>
        /// Returns a dimension type item wrapped around a list item.
        /// </summary>
        /// <param name="dimType"></param>
        /// <returns></returns>
        public DimType GetType(string dimType)
        {
            // A null or unknown name falls back to Dimension, so callers always get a usable
            // value.
            if (dimType == null)
                return DimType.Dimension;

            DimTypeItem item = GetTypeItem(dimType);
            if (item == null)
                return DimType.Dimension;

            return item.Type;
        }

        #endregion
    }

    public class Constants
    {
        public const double FeetToInches = 12.0f;
        public const double FeetToMillimeters = 304.8;
        /// <summary>
        /// 1.0f is exactly 1 and widens to double, so this is 1/304.8, about 0.00328084 ft per mm.
        /// </summary>
        public const double MillimetersToFeet = 1.0f / FeetToMillimeters;
        public const double InchesToFeet = 1.0f / FeetToInches;

        public const string ShapeRectangular = "Rectangular";
        public const string ShapeRound = "Round";
        public const string ShapeCircular = "Circular";
        public const string ShapeOval = "Oval";
        public const string ShapeInvalid = "Invalid";
        public const string ShapeUnknown = "Unknown";

        // Duct System Types
        public static string DuctType = typeof(DuctType).ToString();
        /// <summary>
        /// typeof(...).ToString() gives the namespace-qualified name, such as
        /// "Autodesk.Revit.DB.Mechanical.FlexDuctType". These are static rather than const because
        /// typeof is not a compile-time constant.
        /// </summary>
        public static string FlexDuctType = typeof(FlexDuctType).ToString();
        public static string PipeType = typeof(PipeType).ToString();
        public static string FlexPipeType = typeof(FlexPipeType).ToString();

        // System Families
        public const string SystemFamilyRectangularDuct = "Rectangular Duct";
        public const string SystemFamilyRoundDuct = "Round Duct";
        public const string SystemFamilyOvalDuct = "Oval Duct";
        public const string SystemFamilyPipes = "Pipe Types";

        // Parameters
        public const string ParameterDiameter = "Diameter";
        public const string ParameterWidth = "Width";
        public const string ParameterHeight = "Height";

        // Centerlines
        public static XYZ MoveAwayVector = new XYZ(0.0f, 0.0f, 0.0f);

        // Insulation
        public const string mapOutsideInsulationType = "Outside";
        public const string mapInsideInsulationType = "Inside";

        // Insulation
        public const string ParameterInsulationThickness = "Insulation Thickness";

        // Liner
        public const string ParameterLiningThickness = "Lining Thickness";

        public const string MEPCurveType = "MEPCurveType";

        /// <summary>
        /// Static initializers run in textual order. This list must stay below the type-name
        /// fields, or its TypeName values would be null.
        /// </summary>
        public static List<MEPCurveTypeItem> MEPCurveTypeItems = new List<MEPCurveTypeItem>()
        {
            new MEPCurveTypeItem("Duct (rectangular, round, oval)", DuctType, typeof(DuctType)),
            new MEPCurveTypeItem("Flexible Duct (rectangular, round)", FlexDuctType, typeof(FlexDuctType)),
            new MEPCurveTypeItem("Pipe", PipeType, typeof(PipeType)),
            new MEPCurveTypeItem("Flexible Pipe", FlexPipeType, typeof(FlexPipeType))
        };

        /// <summary>
        /// These names are the strings that DimTypeItemList.GetTypeItem(string) and GetType(string)
        /// match against.
        /// </summary>
        public static DimTypeItemList DimTypes = new DimTypeItemList()
        {
            new DimTypeItem("Dimension", DimType.Dimension),
            new DimTypeItem("Constant", DimType.Constant),
            new DimTypeItem("Calculation", DimType.Calculation)
        };

        public const double Eps = 1.0e-9;
        public const double EpsSqrt = 1.0e-5;
        public const double TwoPi = System.Math.PI * 2.0;
        public const double Pi = System.Math.PI;
        public const double HalfPi = System.Math.PI * 0.5;
    }

    static class Geom
    {
        /// <summary>
        /// Default check for zero value (with 1.0e-9 default tolerance)
        /// </summary>
        /// <param name="val"></param>
        /// <returns></returns>
        public static bool IsZero(double val, double tol)
        {
            // The bound is strict, so a value equal to tol is not zero. NaN is never zero.
            return val < tol && -val < tol;
        }

        public static bool IsZero(double val)
        {
            return IsZero(val, Constants.Eps);
        }

        /// <summary>
        /// Check, that 2 values are equal with epsilon = 1.0e-9 by default
        /// </summary>
        /// <remarks>
        /// Optimized version, assuming the optimization done by the compiler (usual Release build)
        /// </remarks>
        public static bool IsEqual(double a, double b, double tol)
        {
            // The tolerance is absolute, not relative. Above about 1e7, neighbouring doubles lie
            // more than 1e-9 apart, so this becomes exact equality.
            return IsZero(a, tol) && IsZero(b, tol) || IsZero(a - b, tol);
        }

        public static bool IsEqual(double a, double b) { return IsEqual(a, b, Constants.Eps); }

        /// <summary>
        /// The same as a &lt;= b within maximum double resolution
        /// </summary>
        public static bool IsSmallerOrEqual(double a, double b)
        {
            double diff = b - a;
            // Differences within Eps count as equal, so IsSmallerOrEqual(1.0 + 5e-10, 1.0) is
            // true.
            return IsZero(diff, Constants.Eps) || diff > 0.0;
        }

        /// <summary>
        /// The same as a &lt;= b within maximum double resolution
        /// </summary>
        public static bool IsGreaterOrEqual(double a, double b)
        {
            double diff = a - b;
            return IsZero(diff, Constants.Eps) || diff > 0.0;
        }

        /// <summary>
        /// Angle between two non-zero vectors (Right hand vector rule)
        /// with return value [0.0 ... 2 pi radians]
        /// </summary>
        /// <param name="a">notmalized vector</param>
        /// <param name="b">notmalized vector</param>
        /// <param name="axis">the axis between them, normalized vector</param>
        /// <remarks>
        /// Input vectors should be normalized
        /// </remarks>
        public static double AngleFromTo(XYZ a, XYZ b, out XYZ axis)
        {
            // With the axis taken as a×b, the cross product in the overload never points against
            // it. The result therefore stays in [0, π].
            axis = a.CrossProduct(b);
            return AngleFromTo(a, b, axis);
        }

        public static double AngleFromTo(XYZ a, XYZ b, XYZ axis)
        {
            a = a.Normalize();
            b = b.Normalize();
            double dot = a.DotProduct(b);
            double denom = a.GetLength() * b.GetLength();

            if (denom == 0.0) return 0.0; // at least one of vectors is zero
            // Rounding pulls cosines pushed just outside [-1, 1] by float error back inside, for
            // example 1.0000000000000002 to 1.0. Otherwise Acos would return NaN.
            if (dot > 1.0 || dot < -1.0)
                dot = System.Math.Round(dot, 5);
            double angle = System.Math.Acos(dot / denom);
            if (angle != 0.0)
            {
                XYZ cross = a.CrossProduct(b);
                // The angle is counterclockwise about axis. When a×b points against axis, the
                // angle is measured the other way round, so 90° becomes 270°.
                if (0.0 > axis.DotProduct(cross))
                    angle = Constants.TwoPi - angle;
            }
            return angle;
        }

        /// <summary>
        /// 2D vector intersection
        /// </summary>
        /// <param name="p1"></param>
        /// <param name="v1">must be unit</param>
        /// <param name="p2"></param>
        /// <param name="v2">must be unit</param>
        /// <param name="intersection"></param>
        /// <returns></returns>
        public static bool GetLineIntersection(XYZ p1, XYZ v1, XYZ p2, XYZ v2, out XYZ intersection)
        {
            intersection = null;
            // Parallel and antiparallel directions both return false, with intersection left null.
            if (v1.IsParallel(v2)) return false;
            // The 2D system is solved in coordinates i and j, which are the two other than the
            // cross product's dominant one. For a normal along Z (index 2), i is X and j is Y. The
            // result is a point on the second line, p2 + t·v2.
            int i = (v1.CrossProduct(v2).MaxCoordIndex() + 1) % 3; // index of larger coordinate of the vector in 3D
            int j = (i + 1) % 3; // next coordinate index after i
            double t = (v1[j] * (p1[i] - p2[i]) - v1[i] * (p1[j] - p2[j])) / (v2[i] * v1[j] - v2[j] * v1[i]);
            intersection = p2 + t * v2;
            return true;
        }

        /// <summary>
        /// Closest points of two lines
        /// </summary>
        /// <returns>true if intersects</returns>
        public static bool ClosestPoints(out XYZ p1, XYZ pt1, XYZ v1, out XYZ p2, XYZ pt2, XYZ v2)
        {
            XYZ w, u, v;
            bool result = false;
            double a, b, c, d, e;
            double s, t;

            // defaults, if no intersection found
            p1 = p2 = XYZ.Zero;

            w = pt2 - pt1;

            a = v1.DotProduct(w);
            b = v1.DotProduct(v2);
            c = v1.DotProduct(v1);
            d = v2.DotProduct(w);
            e = v2.DotProduct(v2);
            double D = v2.DotProduct(v1);
            double sc = (D * a - c * d);
            double tc = (c * e - D * b);

            // tc equals |v1|²|v2|² − (v1·v2)², which is zero for parallel directions. Below 0.0001
            // the lines count as parallel, and both outputs stay XYZ.Zero.
            if (System.Math.Abs(c) > 0.0 && System.Math.Abs(tc) > 0.0001)
            {
                // intersecting
                result = true;
                t = sc / tc;
                s = (a + b * t) / c;
                u = new XYZ(s * v1.X, s * v1.Y, s * v1.Z);
                v = new XYZ(t * v2.X, t * v2.Y, t * v2.Z);
                p1 = pt1 + u;
                p2 = pt2 + v;
            }
            return result;
        }
    };
    /// <summary>
    /// An immutable segment that caches its length vector and unit direction.
    /// </summary>
    class LineSegment
    {
        XYZ start, end;
        XYZ lengthDirection;
        XYZ direction; // it means normalized length direction

        /// <summary>
        /// Start
        /// </summary>
        public XYZ Start { get { return start; } }
        /// <summary>
        /// End
        /// </summary>
        public XYZ End { get { return end; } }
        /// <summary>
        /// Length direction
        /// </summary>
        public XYZ LengthDirection { get { return lengthDirection; } }

        /// <summary>
        /// Direction &lt;=> HasUnitLength()
        /// </summary>
        public XYZ Direction { get { return direction; } }

        /// <summary>
        /// Create Line given points
        /// </summary>
        public LineSegment(XYZ start, XYZ end)
        {
            this.start = start;
            this.end = end;
            this.lengthDirection = end - start;
            this.direction = this.lengthDirection.Normalize();
        }

        /// <summary>
        /// Create Line wich starts in and goes in dirction and so on.
        /// </summary>
        /// <param name="start">start point</param>
        /// <param name="direction">direction</param>
        /// <param name="length">length</param>
        public LineSegment(XYZ start, XYZ direction, double length)
        {
            this.start = start;
            this.direction = direction.Normalize();
            // This uses direction as passed, not normalized. With (2,0,0) and length 3, End lies 6
            // from Start, so pass a unit vector.
            this.lengthDirection = direction * length;
            this.end = start + lengthDirection;
        }

        /// <summary>
        /// Length of the Line Segment
        /// </summary>
        public double Length()
        {
            return LengthDirection.GetLength();
        }

        /// <summary>
        /// Starting parameter is equal to 0
        /// </summary>
        public double ParamStart()
        {
            return 0.0;
        }

        /// <summary>
        /// Ending parameter is equal to Length of initial LineSegment
        /// </summary>
        public double ParamEnd()
        {
            return Length();
        }

        /// <summary>
        /// Parameter for specified point
        /// </summary>
        /// <remarks>
        /// often used
        /// </remarks>
        public double ParamOf(XYZ p)
        {
            // The parameter is the distance from Start along the segment, in model length units.
            // It is 0 at Start and Length() at End, and negative before Start.
            return this.LengthDirection.DotProduct(p - this.Start) / this.Length();
        }

        /// <summary>
        /// Evaluation of Segment by parameter
        /// </summary>
        /// <param name="t">parameter t in [0,length]</param>
        /// <remarks>
        /// often used
        /// </remarks>
        public XYZ ParamEval(double t)
        {
            return new XYZ(Start.X + Direction.X * t, Start.Y + Direction.Y * t, Start.Z + Direction.Z * t);
        }

        /// <summary>
        /// Distance to the <em>infinite</em> line defined by this line segment.
        /// To find the distande between the line segment, use <see cref="LineSegment.ClosestLineSegmentPointTo"/>
        /// </summary>
        public double LineDistanceTo(XYZ p)
        {
            XYZ proj;
            this.ClosestLinePointTo(p, out proj);
            return (p - proj).GetLength();
        }

        /// <summary>
        /// Closest point to infinite line segment
        /// </summary>
        public bool ClosestLinePointTo(XYZ p, out XYZ result)
        {
            XYZ from_start = this.Start - p;
            XYZ from_end = this.End - p;
            // Result is the projection onto the infinite line. The return value is true when that
            // projection falls between Start and End, since the signed offsets then have opposite
            // signs or one is zero.
            result = this.Start + (p - this.Start).DotProduct(this.Direction) * this.Direction;
            return Geom.IsSmallerOrEqual(from_start.DotProduct(Direction) * from_end.DotProduct(Direction), 0.0);
        }

        /// <summary>
        /// Closest point to line segment
        /// </summary>
        public bool ClosestLineSegmentPointTo(XYZ p, out XYZ result)
        {
            // projecting
            XYZ from_start = this.Start - p;
            XYZ from_end = this.End - p;
            result = this.Start + (p - this.Start).DotProduct(this.Direction) * this.Direction;
            bool on_line = Geom.IsSmallerOrEqual(from_start.DotProduct(Direction) * from_end.DotProduct(Direction), 0.0);
            if (on_line == false)
            {
                // outside of line segment, then nearest is start or end
                result = Geom.IsSmallerOrEqual(from_start.GetLength(), from_end.GetLength()) ? this.Start : this.End;
            }
            return on_line;
        }

        /// <summary>
        /// Does point lies on the line segment
        /// </summary>
        public bool IsOnSegment(XYZ p)
        {
            // Both tests use the absolute 1e-9 tolerance.
            if (IsOnLine(p) == false)
                return false;
            XYZ from_start = this.Start - p;
            XYZ from_end = this.End - p;
            return Geom.IsSmallerOrEqual(from_start.DotProduct(Direction) * from_end.DotProduct(Direction), 0.0);
        }

        /// <summary>
        /// Does point lies on the infinite line defined by line segment
        /// </summary>
        public bool IsOnLine(XYZ p)
        {
            return Geom.IsZero(LineDistanceTo(p));
        }

        public bool IsSimilar(LineSegment a)
        {
            // Only the same direction counts. Antiparallel segments are not similar.
            return direction.IsCodirectionalTo(a.direction);
        }
    };

    // Utilities for revit classes

    static class Extensions
    {
        /// <summary>
        /// Is parallel to other vector
        /// </summary>
        public static bool IsParallel(this XYZ a, XYZ b, double tol)
        {
            // Already-unit vectors skip normalization. The tolerance applies to |cos|, so opposite
            // directions count as parallel.
            if (a.IsUnitLength() && b.IsUnitLength())
                return Geom.IsEqual(System.Math.Abs(a.DotProduct(b)), 1.0, tol);
            else
            {
                a = a.Normalize();
                b = b.Normalize();
                return Geom.IsEqual(System.Math.Abs(a.DotProduct(b)), 1.0, tol);
            }
        }

        public static bool IsParallel(this XYZ a, XYZ b)
        {
            return a.IsParallel(b, Constants.Eps);
        }

        /// <summary>
        /// Is codirectional to other vector
        /// </summary>
        public static bool IsCodirectionalTo(this XYZ a, XYZ b, double tol)
        {
            if (a.IsUnitLength() && b.IsUnitLength())
                return a.IsAlmostEqualTo(b, tol);
            else
            {
                XYZ _a = a.Normalize();
                XYZ _b = b.Normalize();
                return _a.IsAlmostEqualTo(_b, tol);
            }
        }

        public static bool IsCodirectionalTo(this XYZ a, XYZ b)
        {
            return a.IsCodirectionalTo(b, Constants.Eps);
        }

        /// <summary>
        /// List of connectors
        /// </summary>
        public static List<Connector> GetList(this ConnectorManager connectorManager)
        {
            List<Connector> connectors = new List<Connector>();
            // Copying into a list gives callers Count and indexing, which a ConnectorSet lacks.
            foreach (Connector connector in connectorManager.Connectors)
            {
                connectors.Add(connector);
            }
            return connectors;
        }

        /// <summary>
        /// Transform basis X will changes only X BasisX where Transform.Basis is original basis
        /// </summary>
        public static void SetXAxis(this Transform transform, XYZ xAxis)
        {
            // The current BasisZ is kept to rebuild Y = Z×X, then Z = X×Y. The order matters. Z
            // changes only when xAxis is not perpendicular to the old Z. Nothing is normalized, so
            // xAxis should be unit.
            transform.BasisX = xAxis;
            transform.BasisY = transform.BasisZ.CrossProduct(transform.BasisX);
            transform.BasisZ = transform.BasisX.CrossProduct(transform.BasisY);
        }

        /// <summary>
        /// Basic X and Y directions, basis Z would be cross product of given
        /// </summary>
        public static void SetXYAxis(this Transform transform, XYZ xAxis, XYZ yAxis)
        {
            transform.BasisX = xAxis;
            // yAxis only fixes the plane and side. For x = (1,0,0) and y = (1,1,0), Z becomes
            // (0,0,1) and Y becomes (0,1,0).
            transform.BasisZ = transform.BasisX.CrossProduct(yAxis);
            transform.BasisY = transform.BasisZ.CrossProduct(transform.BasisX);
        }

        /// <summary>
        /// Index of coordinate having maximal absolute value
        /// </summary>
        /// <param name="p"></param>
        /// <returns></returns>
        public static int MaxCoordIndex(this XYZ p)
        {
            double ax = Math.Abs(p.X);
            double ay = Math.Abs(p.Y);
            // Ties favour the lower index: (1,1,0) gives 0 and (0,1,1) gives 1.
            if (ax >= ay)
                return ax >= Math.Abs(p.Z) ? 0 : 2;
            else
                return ay >= Math.Abs(p.Z) ? 1 : 2;
        }
    };
}
