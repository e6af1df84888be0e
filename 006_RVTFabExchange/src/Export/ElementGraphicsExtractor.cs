/*
 * Turns Revit element geometry into placement matrices in output units and into bXML geometry
 * nodes. The constructor fixes the detail-level geometry options and the unit factor that every
 * method uses. GetFamilyInstanceMatrix and GetMatrixArray produce the 16-value matrices stored on
 * export records. WriteGraphics walks an element's geometry, follows nested instances with
 * accumulated transforms, and hands each solid to WriteMesh along with the shared-coordinates
 * transform.
 */
using System;
using System.Collections.Generic;

using Autodesk.Revit.UI;
using Autodesk.Revit.DB;
using Autodesk.Revit.DB.Mechanical;
using Autodesk.Revit.DB.Plumbing;

namespace RVTFabExchange.Export
{
    /// <summary>
    /// Holds the three vertex indices of one triangle.
    /// </summary>
    class TriFace
    {
        public int v1;
        public int v2;
        public int v3;

        public TriFace()
        {
        }
    }

    partial class ElementGraphicsExtractor
    {
        private ExternalCommandData cmdData;
        /// <summary>
        /// Set once in the constructor; every get_Geometry call here uses this detail level.
        /// </summary>
        private Options options;
        private bXMLManaged.bXMLWrapper bXMLWriter;
        private double conversionFactor;

        public ElementGraphicsExtractor(ExternalCommandData CmdData,
            ViewDetailLevel detail,
            bXMLManaged.bXMLWrapper writer,
            bool useMetric)
        {
            cmdData = CmdData;
            UIApplication uiApp = cmdData.Application;
            options = uiApp.Application.Create.NewGeometryOptions();
            options.DetailLevel = detail;
            bXMLWriter = writer;

            // Uses the same factor as the connector extractor, so matrices and connector data
            // share the same units.
            if (useMetric) { conversionFactor = 25.4 * Constants.FeetToInches; }
            else { conversionFactor = Constants.FeetToInches; }
        }

        /// <summary>
        /// Uses the first GeometryInstance as the placement and returns null when there is none,
        /// or no geometry at all. The origin is scaled to output units before the
        /// shared-coordinates transform is applied.
        /// </summary>
        public double[] GetFamilyInstanceMatrix(Element element, bool useSharedCoords,
            Transform projectPositionTransform)
        {
            GeometryElement gElem = element.get_Geometry(options);
            if (gElem == null)
                return null;
            IEnumerator<GeometryObject> eGeoObject = gElem.GetEnumerator();

            while (eGeoObject.MoveNext())
            {
                GeometryInstance instance = eGeoObject.Current as GeometryInstance;
                if (instance != null)
                {
                    // Only the origin is scaled; the basis vectors stay unit directions.
                    Transform transform = instance.Transform;
                    transform.Origin = transform.Origin * conversionFactor;
                    if (useSharedCoords)
                    {
                        transform.Origin = projectPositionTransform.OfPoint(transform.Origin);
                        transform.BasisX = projectPositionTransform.OfVector(transform.BasisX);
                        transform.BasisY = projectPositionTransform.OfVector(transform.BasisY);
                        transform.BasisZ = projectPositionTransform.OfVector(transform.BasisZ);
                    }
                    return this.GetMatrixArray(transform);
                }
            }
            return null;
        }

        /// <summary>
        /// Lays out a row-major 4×4 matrix with the basis vectors as the first three rows and the
        /// origin as the last row. For example, an identity rotation at (10,20,30) gives 1,0,0,0,
        /// 0,1,0,0, 0,0,1,0, 10,20,30,1.
        /// </summary>
        public double[] GetMatrixArray(Transform transform)
        {
            double[] matrix = { 
                  transform.BasisX.X,     transform.BasisX.Y,     transform.BasisX.Z,    (double) 0,
                  transform.BasisY.X,     transform.BasisY.Y,     transform.BasisY.Z,    (double) 0,
                  transform.BasisZ.X,     transform.BasisZ.Y,     transform.BasisZ.Z,    (double) 0,
                  transform.Origin.X,     transform.Origin.Y,     transform.Origin.Z,    (double) 1,
            };
            return matrix;
        }

        public void WriteGraphics(Element element,
            IntPtr slx_root, bool useSharedCoords,
            Transform projectPositionTransform)
        {
            GeometryElement gElement = element.get_Geometry(options);
            if (gElement != null)
            {
                // One SLX_GEOMETRY node is created per element, and only when the element has
                // geometry.
                IntPtr slx_component = bXMLWriter.AddChildElement(slx_root, (int)XmlTags.SLX_GEOMETRY);

                // Starts from the identity transform; nested instances add their own transforms
                // inside WriteObjects.
                GeometryElement transformed = gElement.GetTransformed(Transform.Identity);
                WriteObjects(transformed, Transform.Identity,
                    slx_component,
                    useSharedCoords, projectPositionTransform);
            }
        }

        /// <summary>
        /// Solids are written as meshes. Nested instances are followed recursively with their own
        /// transform combined with the parent one.
        /// </summary>
        private void WriteObjects(GeometryElement gElement, Transform transform,
            IntPtr slx_root, bool useSharedCoords, Transform projectPositionTransform)
        {
            IEnumerator<GeometryObject> eGeoObject = gElement.GetEnumerator();

            while (eGeoObject.MoveNext())
            {
                Solid solid = eGeoObject.Current as Solid;
                if (solid != null)
                {
                    WriteMesh(solid, transform, slx_root, useSharedCoords, projectPositionTransform);
                }
                else
                {
                    GeometryInstance instance = eGeoObject.Current as GeometryInstance;
                    if (instance != null)
                    {
                        // Multiplying the parent by the child maps symbol points through the child
                        // transform first and then the parent.
                        WriteObjects(instance.SymbolGeometry, transform.Multiply(instance.Transform),
                            slx_root,
                            useSharedCoords, projectPositionTransform);
                    }
                }
            }
        }

        /// <summary>
        /// Maps a point to (u, v) on a cylindrical face. The point is moved into a frame built from
        /// the two radius vectors and the axis at the face origin. v is the height along the axis
        /// and u is acos(x/R), which lies in [0, π]. For example, a local x of R/2 gives u = π/3.
        /// </summary>
        private UV transform3DPointOnSurface(XYZ Coordinate, CylindricalFace face)
        {
            Transform transform = Transform.Identity;

            XYZ radius1 = face.get_Radius(0);
            XYZ radius2 = face.get_Radius(1);
            transform.BasisX = radius1.Normalize();
            transform.BasisY = radius2.Normalize();
            transform.BasisZ = face.Axis.Normalize();
            transform.Origin = face.Origin;

            Coordinate = transform.Inverse.OfPoint(Coordinate);

            double v = Coordinate.Z;
            double R = face.get_Radius(0).GetLength();
            double S = face.get_Radius(1).GetLength();

            double costheta = Coordinate.X / R;
            // Clamping keeps Acos from returning NaN when rounding pushes the ratio slightly past
            // ±1.
            if (costheta > 1.0) costheta = 1.0;
            if (costheta < -1.0) costheta = -1.0;
            double u = Math.Acos(costheta);

            return new UV(u, v);
        }
    }
}
