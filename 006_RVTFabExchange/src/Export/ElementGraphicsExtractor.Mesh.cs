using System;
using System.Collections.Generic;

using Autodesk.Revit.DB;

namespace RVTFabExchange.Export
{
    /// <summary>
    /// The mesh half of the graphics writer: each solid becomes one shell of triangulated faces.
    /// </summary>
    partial class ElementGraphicsExtractor
    {
        /// <summary>
        /// Writes a shell holding the solid's points under vertices (one XYZ each, placed by
        /// transform, in output units, then moved to the shared co-ordinates when asked) and its
        /// triangles under indices (one TRI each: three indices into the vertices). A solid
        /// without faces writes nothing.
        /// </summary>
        private unsafe void WriteMesh(Solid solid, Transform transform, IntPtr slx_root,
            bool useSharedCoords, Transform projectPositionTransform)
        {
            List<XYZ> vertices = new List<XYZ>();
            List<TriFace> triFaces = new List<TriFace>();

            foreach (Face face in solid.Faces)
            {
                Mesh mesh = face.Triangulate();
                if (mesh == null)
                    continue;

                int first = vertices.Count;
                foreach (XYZ point in mesh.Vertices)
                {
                    XYZ vertex = transform.OfPoint(point) * conversionFactor;
                    if (useSharedCoords)
                        vertex = projectPositionTransform.OfPoint(vertex);
                    vertices.Add(vertex);
                }

                for (int i = 0; i < mesh.NumTriangles; i++)
                {
                    MeshTriangle triangle = mesh.get_Triangle(i);
                    TriFace triFace = new TriFace();
                    triFace.v1 = first + (int)triangle.get_Index(0);
                    triFace.v2 = first + (int)triangle.get_Index(1);
                    triFace.v3 = first + (int)triangle.get_Index(2);
                    triFaces.Add(triFace);
                }
            }

            if (triFaces.Count == 0)
                return;

            IntPtr slx_shell = bXMLWriter.AddChildElement(slx_root, (int)XmlTags.SLX_SHELL);
            IntPtr slx_vertices = bXMLWriter.AddChildElement(slx_shell, (int)XmlTags.SLX_VERTICES);
            IntPtr slx_indices = bXMLWriter.AddChildElement(slx_shell, (int)XmlTags.SLX_INDICES);

            double[] pts = new double[3];
            fixed (double* pPts = pts)
            {
                foreach (XYZ vertex in vertices)
                {
                    pts[0] = vertex.X;
                    pts[1] = vertex.Y;
                    pts[2] = vertex.Z;
                    bXMLWriter.SetRealArray(bXMLWriter.AddChildElement(slx_vertices, (int)XmlTags.SLX_XYZ), pPts, 3);
                }

                foreach (TriFace triFace in triFaces)
                {
                    pts[0] = triFace.v1;
                    pts[1] = triFace.v2;
                    pts[2] = triFace.v3;
                    bXMLWriter.SetRealArray(bXMLWriter.AddChildElement(slx_indices, (int)XmlTags.SLX_TRI), pPts, 3);
                }
            }
        }
    }
}
