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
        /// Each coordinate is scaled by 1000 and truncated toward zero, so X = 1.23456 contributes
        /// 1234 and -0.0004 contributes 0.
        /// </summary>
        public int GetHashCode(XYZ pt)
        {
            return
              ((int)(pt.X * 1000)).GetHashCode()
              ^ ((int)(pt.Y * 1000)).GetHashCode()
              ^ ((int)(pt.Z * 1000)).GetHashCode();
        }
    }
}
