using System.Collections.Generic;
using Autodesk.Revit.DB;

namespace RVTFabExchange.Import
{
    /// <summary>
    /// This will require to have an equality comparer to check
    /// if two instances are equals.
    /// </summary>
    class XyzComparer : IEqualityComparer<XYZ>
    {
        public bool Equals(XYZ pt1, XYZ pt2)
        {
            return pt1.IsAlmostEqualTo(pt2);
        }

        /// <summary>
        /// Each coordinate is scaled by 1000 and rounded, so X = 1.23456 contributes 1234 and
        /// -0.0004 contributes 0; 0.9999999 and 1.0 both contribute 1000.
        /// </summary>
        public int GetHashCode(XYZ pt)
        {
            return
              ((int)System.Math.Round(pt.X * 1000)).GetHashCode()
              ^ ((int)System.Math.Round(pt.Y * 1000)).GetHashCode()
              ^ ((int)System.Math.Round(pt.Z * 1000)).GetHashCode();
        }
    }
}
