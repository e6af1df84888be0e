using Autodesk.Revit.DB;

namespace RVTFabExchange.Import
{
    /// <summary>
    /// This class contains the create cruve segment
    /// </summary>
    class CreatedCurveSegment
    {
        private MEPCurve mepCurveInstance;
        private LineSegment segment;


        /// <summary>
        /// Get the MEP cruve instance where this belongs
        /// </summary>
        public MEPCurve MEPCurveInstance
        {
            get { return mepCurveInstance; }
        }

        /// <summary>
        /// Get the created segment which will used for checking if a
        /// connector is inside or not
        /// </summary>
        public LineSegment Segment
        {
            get { return segment; }
        }

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="mepCurveInstance">MEP cruve instance where this belongs</param>
        /// <param name="startPoint">Start point of the segment</param>
        /// <param name="endPoint">End point of the segment</param>
        public CreatedCurveSegment(MEPCurve mepCurveInstance, XYZ startPoint, XYZ endPoint)
        {
            // Keeps the owning curve so a point found on the segment can be traced back to it.
            this.mepCurveInstance = mepCurveInstance;
            this.segment = new LineSegment(startPoint, endPoint);
        }

        /// <summary>
        /// Check if a given point is inside of the segment or not
        /// </summary>
        /// <param name="pt">3D point</param>
        /// <returns>True / False</returns>
        public bool IsLocateOn(XYZ pt)
        {
            // A null point reports false rather than reaching the segment test. Any tolerance
            // comes from LineSegment.IsOnSegment.
            if (pt == null) return false;
            return this.segment.IsOnSegment(pt);
        }
    }
}
