/*
 * Gathers one exported element's identity, service, insulation, level, transform, flex spline
 * points and connectors, and writes them out in one of two forms. Write emits a single
 * comma-separated text line, and each ConnectorData appends its own fields to that line before it
 * ends. WriteXml fills a given XML node through the bXML wrapper: it adds name, service, optional
 * insulation, section, matrix and vertex children, then one connector node per ConnectorData. The
 * caller sets every field before either writer runs, and the writers only read them.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.IO;
using Autodesk.Revit.UI;
using Autodesk.Revit.DB;
using Autodesk.Revit.ApplicationServices;
using Autodesk.Revit.DB.Structure;
using Autodesk.Revit.DB.Architecture;
using Autodesk.Revit.DB.Mechanical;
using Autodesk.Revit.DB.Analysis;

namespace RVTFabExchange.Export
{
    class ElementConnectorData
    {
        public string type1;
        public string type2;
        /// <summary>
        /// WriteXml reads these as parallel arrays, so service_names[i] goes with service_types[i].
        /// When service_names is present, it needs at least as many entries as service_types.
        /// </summary>
        public string[] service_names;
        public string[] service_types;
        public string guid;
        public double InsulationThickness;
        public double LiningThickness;
        public string Level;

        /// <summary>
        /// When set, exactly its first 16 values are passed to the XML writer as the element's
        /// matrix. A null matrix omits the matrix node.
        /// </summary>
        public double[] matrix;

        public int splineControlCount;
        /// <summary>
        /// Holds flat x, y, z triples. WriteXml reads 3 × splineControlCount values from it, so the
        /// array must be at least that long.
        /// </summary>
        public double[] splineControls;

        public List<ConnectorData> connectors = new List<ConnectorData>();

        public ElementConnectorData()
        {
            // With a zero count, WriteXml writes no vertex list, so splineControls can stay null
            // until points are set.
            splineControlCount = 0;
        }

        public void Write(StreamWriter streamWriter)
        {
            // The line starts with the two type strings, a fixed Standard field and the connector
            // count. For example, Duct, Elbow and two connectors give "Duct,Elbow,Standard,2", and
            // then each connector appends fields that begin with a comma.
            streamWriter.Write("{0},{1},Standard,{2}", type1, type2, connectors.Count);

            foreach (ConnectorData cData in connectors)
            {
                cData.Write(streamWriter);
            }

            // The newline is written only after every connector, so one element stays on one line.
            streamWriter.Write(streamWriter.NewLine);
        }

        public unsafe void WriteXml(bXMLManaged.bXMLWrapper bXMLWriter, IntPtr slx_root)
        {
            bXMLWriter.SetTextAttribute(slx_root, (int)XmlTags.SLX_GUID, this.guid);

            IntPtr bxml_name = bXMLWriter.AddChildElement(slx_root, (int)XmlTags.SLX_NAME);
            // The name is type1, joined to type2 with an underscore only when type2 has non-blank
            // text. Duct and Elbow give Duct_Elbow, while Duct and "  " give Duct. type2 must not
            // be null, since Trim is called on it.
            string strCombined = type1;
            if (type2.Trim() != String.Empty)
                strCombined = strCombined  + "_" + type2;
            bXMLWriter.SetText(bxml_name, strCombined);

            //Service combined string
            IntPtr bxml_services = bXMLWriter.AddChildElement(slx_root, (int)XmlTags.SLX_SERVICES);
            string strService = string.Empty;
            // The loop takes the first index whose type, plus "_" and the matching name when that
            // name is non-empty, gives non-empty text, then stops. For example, types ["",
            // "Supply"] with names [null, "SA"] skip index 0 and give Supply_SA. If no index
            // qualifies, Not_Set is used, so exactly one service node is always written.
            for (int i = 0; this.service_types != null && (i < this.service_types.Count()) && string.IsNullOrEmpty(strService); i++)
            {
                strService = this.service_types[i];
                if (service_names != null && !string.IsNullOrEmpty(service_names[i]))
                    strService = strService + "_" + this.service_names[i];
            }
            if (string.IsNullOrEmpty(strService))
                strService = "Not_Set";

            IntPtr bxml_service = bXMLWriter.AddChildElement(bxml_services, (int)XmlTags.SLX_SERVICE);
            bXMLWriter.SetText(bxml_service, strService);

            // Only one insulation node is written, and outside insulation wins over lining.
            // Insulation 0.5 with lining 0.25 writes Outside with gauge 0.5, and insulation 0 with
            // lining 0.25 writes Inside with 0.25. If neither value is above zero, the node is
            // skipped.
            if (InsulationThickness > 0 || LiningThickness > 0)
            {
                string strValue;
                Double dblValue;

                if (InsulationThickness > 0)
                {
                    strValue = "Outside";
                    dblValue = InsulationThickness;
                }
                else
                {
                    strValue = "Inside";
                    dblValue = LiningThickness;
                }

                IntPtr bxml_insulation = bXMLWriter.AddChildElement(slx_root, (int)XmlTags.SLX_INSULATION);
                IntPtr bxml_insulation_type = bXMLWriter.AddChildElement(bxml_insulation, (int)XmlTags.SLX_TYPE);
                bXMLWriter.SetText(bxml_insulation_type, strValue);

                IntPtr bxml_gauge = bXMLWriter.AddChildElement(bxml_insulation, (int)XmlTags.SLX_GAUGE);
                bXMLWriter.SetReal(bxml_gauge, dblValue);
            }

            // A null or empty Level omits the section node.
            if (!string.IsNullOrEmpty(this.Level))
            {
                IntPtr bxml_section = bXMLWriter.AddChildElement(slx_root, (int)XmlTags.SLX_SECTION);
                IntPtr bxml_section_name = bXMLWriter.AddChildElement(bxml_section, (int)XmlTags.SLX_NAME);
                bXMLWriter.SetText(bxml_section_name, this.Level);
            }

            if (matrix != null)
            {
                IntPtr bxml_matrix_16 = bXMLWriter.AddChildElement(slx_root, (int)XmlTags.SLX_MATRIX);
                // fixed pins the managed array, so its address stays valid while the native writer
                // reads through the pointer.
                fixed (double* pMatrix = matrix)
                {
                    bXMLWriter.SetRealArray(bxml_matrix_16, pMatrix, 16);
                }
            }

            if (splineControlCount > 0)
            {
                IntPtr bxml_controls_list = bXMLWriter.AddChildElement(slx_root, (int)XmlTags.SLX_VERTICES);
                bXMLWriter.SetAttribute(bxml_controls_list, "key", "Flex spline controls");

                fixed (double* pControls = splineControls)
                {
                    double* pControl = pControls;
                    // Each pass writes one XYZ child from the next three values and advances the
                    // pointer by 3. A count of 2 reads indices 0–2, then 3–5.
                    for (int i = 0; i < splineControlCount; i++)
                    {
                        IntPtr bxml_control = bXMLWriter.AddChildElement(bxml_controls_list, (int)XmlTags.SLX_XYZ);
                        bXMLWriter.SetRealArray(bxml_control, pControl, 3);
                        pControl += 3;
                    }
                }
            }

            // The connectors node is added after all other children, even when the list is empty.
            IntPtr bxml_connectors = bXMLWriter.AddChildElement(slx_root, (int)XmlTags.SLX_CONNECTORS);
            foreach (ConnectorData cData in connectors)
            {
                cData.WriteXml(bXMLWriter, bxml_connectors);
            }


        }
    }

    /// <summary>
    /// Holds one connector's shape, size, location, orientation vectors, source flag and service
    /// text for both export forms.
    /// </summary>
    class ConnectorData
    {
        public string Shape;
        public double Height;
        public double Width;
        public XYZ Location;
        public XYZ ProjectedOrigin;
        public XYZ NormalVector;
        public XYZ WidthVector;
        public bool Source;
        public string Service; //System name or Address

        /// <summary>
        /// Appends this connector's fields to the parent's current line, each led by a comma.
        /// ProjectedOrigin, Source and Service are not part of the text form. Location,
        /// NormalVector and WidthVector must be non-null.
        /// </summary>
        public void Write(StreamWriter streamWriter)
        {
            // Numbers are written with the invariant culture, so a decimal comma never mixes
            // with the commas between the fields.
            streamWriter.Write(",{0}", Shape);

            // Size is written width first, so Width 12 and Height 8 write ",12x8".
            streamWriter.Write(string.Format(CultureInfo.InvariantCulture, ",{0}x{1}", Width, Height));

            // Points and vectors are written in parentheses, e.g. ",(1.5,0,3)". The inner commas
            // belong to the value and are not field separators.
            streamWriter.Write(string.Format(CultureInfo.InvariantCulture, ",({0},{1},{2})", Location.X, Location.Y, Location.Z));

            streamWriter.Write(string.Format(CultureInfo.InvariantCulture, ",({0},{1},{2})", NormalVector.X, NormalVector.Y, NormalVector.Z));

            streamWriter.Write(string.Format(CultureInfo.InvariantCulture, ",({0},{1},{2})", WidthVector.X, WidthVector.Y, WidthVector.Z));
        }

        public unsafe void WriteXml(bXMLManaged.bXMLWrapper bXMLWriter, IntPtr slx_root)
        {
            // One three-value buffer is reused for every point and vector. Each one is copied in,
            // pinned and passed to the writer before the next overwrites it.
            double[] pts = new double[3];
            IntPtr bxml_port = bXMLWriter.AddChildElement(slx_root, (int)XmlTags.SLX_CONNECTOR);

            IntPtr bxml_service = bXMLWriter.AddChildElement(bxml_port, (int)XmlTags.SLX_SERVICE);
            bXMLWriter.SetText(bxml_service, this.Service);

            IntPtr bxml_source = bXMLWriter.AddChildElement(bxml_port, (int)XmlTags.SLX_SOURCE);
            bXMLWriter.SetTextAttribute(bxml_source, (int)XmlTags.SLX_TYPE, "bool");
            bXMLWriter.SetBool(bxml_source, this.Source);

            IntPtr bxml_shape = bXMLWriter.AddChildElement(bxml_port, (int)XmlTags.SLX_SHAPE);
            bXMLWriter.SetText(bxml_shape, this.Shape);

            IntPtr bxml_height = bXMLWriter.AddChildElement(bxml_port, (int)XmlTags.SLX_HEIGHT);
            bXMLWriter.SetTextAttribute(bxml_height, (int)XmlTags.SLX_TYPE, "real");
            bXMLWriter.SetReal(bxml_height, this.Height);

            IntPtr bxml_width = bXMLWriter.AddChildElement(bxml_port, (int)XmlTags.SLX_WIDTH);
            bXMLWriter.SetTextAttribute(bxml_width, (int)XmlTags.SLX_TYPE, "real");
            bXMLWriter.SetReal(bxml_width, this.Width);

            IntPtr bxml_location = bXMLWriter.AddChildElement(bxml_port, (int)XmlTags.SLX_ORIGIN);
            bXMLWriter.SetTextAttribute(bxml_location, (int)XmlTags.SLX_TYPE, "real[3]");
            {
                pts[0] = Location.X;
                pts[1] = Location.Y;
                pts[2] = Location.Z;
                fixed (double* pPts = pts)
                {
                    bXMLWriter.SetRealArray(bxml_location, pPts, 3);
                }
            }

            // The projected origin is optional, and null skips its node. Location, NormalVector
            // and WidthVector are always written and must be set.
            if (ProjectedOrigin != null)
            {
                IntPtr bxml_projectedorigin = bXMLWriter.AddChildElement(bxml_port, (int)XmlTags.SLX_PORIGIN);
                bXMLWriter.SetTextAttribute(bxml_projectedorigin, (int)XmlTags.SLX_TYPE, "real[3]");
                {
                    pts[0] = ProjectedOrigin.X;
                    pts[1] = ProjectedOrigin.Y;
                    pts[2] = ProjectedOrigin.Z;
                    fixed (double* pPts = pts)
                    {
                        bXMLWriter.SetRealArray(bxml_projectedorigin, pPts, 3);
                    }
                }
            }


            IntPtr bxml_normal = bXMLWriter.AddChildElement(bxml_port, (int)XmlTags.SLX_NORM);
            bXMLWriter.SetTextAttribute(bxml_normal, (int)XmlTags.SLX_TYPE, "real[3]");
            {
                pts[0] = NormalVector.X;
                pts[1] = NormalVector.Y;
                pts[2] = NormalVector.Z;
                fixed (double* pPts = pts)
                {
                    bXMLWriter.SetRealArray(bxml_normal, pPts, 3);
                }
            }

            IntPtr bxml_widthvector = bXMLWriter.AddChildElement(bxml_port, (int)XmlTags.SLX_RIGHT);
            bXMLWriter.SetTextAttribute(bxml_widthvector, (int)XmlTags.SLX_TYPE, "real[3]");
            {
                pts[0] = WidthVector.X;
                pts[1] = WidthVector.Y;
                pts[2] = WidthVector.Z;
                fixed (double* pPts = pts)
                {
                    bXMLWriter.SetRealArray(bxml_widthvector, pPts, 3);
                }
            }
        }
    }
}
