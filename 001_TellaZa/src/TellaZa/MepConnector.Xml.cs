/*
 * Serializes one connector into the exchange XML through bXMLWrapper element handles. WriteXml
 * adds a connector child under the given root, sets its index attribute, and adds shape, height
 * and width children. It then calls writeVector three times to add origin, direction and
 * width-vector children under that same connector element. Each value is set on the handle
 * returned by AddChildElement, so the element must be created first.
 */
using System;
using Autodesk.AutoCAD.Geometry;
using bXMLManaged;
using RVTFabExchange;

namespace TellaZa
{
    internal partial class MepConnector
    {
        /// <summary>
        /// Writes one connector element under the connectors element: index attribute (the layout
        /// node id), shape, height, width, then origin, direction and width vector.
        /// </summary>
        public void WriteXml(bXMLWrapper bXMLWriter, IntPtr slx_root)
        {
            IntPtr slx_conn = bXMLWriter.AddChildElement(slx_root, (int)XmlTags.SLX_CONNECTOR);
            bXMLWriter.SetTextAttribute(slx_conn, (int)XmlTags.SLX_INDEX, this.index.ToString());

            IntPtr slx_shape = bXMLWriter.AddChildElement(slx_conn, (int)XmlTags.SLX_SHAPE);
            bXMLWriter.SetText(slx_shape, this.shape);

            IntPtr slx_height = bXMLWriter.AddChildElement(slx_conn, (int)XmlTags.SLX_HEIGHT);
            // Numeric children carry a type attribute naming their value form: "real" for scalars
            // here, and "real[3]" for vectors.
            bXMLWriter.SetTextAttribute(slx_height, (int)XmlTags.SLX_TYPE, "real");
            bXMLWriter.SetReal(slx_height, this.height);

            IntPtr slx_width = bXMLWriter.AddChildElement(slx_conn, (int)XmlTags.SLX_WIDTH);
            bXMLWriter.SetTextAttribute(slx_width, (int)XmlTags.SLX_TYPE, "real");
            bXMLWriter.SetReal(slx_width, this.width);

            // These calls fix the order of the vector children: origin, then norm, then right.
            this.writeVector(bXMLWriter, slx_conn, XmlTags.SLX_ORIGIN, this.location);
            this.writeVector(bXMLWriter, slx_conn, XmlTags.SLX_NORM, this.normalVector);
            this.writeVector(bXMLWriter, slx_conn, XmlTags.SLX_RIGHT, this.widthVector);
        }

        private void writeVector(bXMLWrapper bXMLWriter, IntPtr slx_conn, XmlTags tag, Vector3d vector)
        {
            IntPtr slx_vector = bXMLWriter.AddChildElement(slx_conn, (int)tag);
            bXMLWriter.SetTextAttribute(slx_vector, (int)XmlTags.SLX_TYPE, "real[3]");

            // Components go in X, Y, Z order, so (1, 0, 0) is written as [1, 0, 0].
            double[] pts = new double[] { vector.X, vector.Y, vector.Z };
            unsafe
            {
                // The array is pinned so that the pointer passed to SetRealArray stays valid while
                // the three doubles are read.
                fixed (double* p = pts)
                {
                    bXMLWriter.SetRealArray(slx_vector, p, 3);
                }
            }
        }
    }
}
