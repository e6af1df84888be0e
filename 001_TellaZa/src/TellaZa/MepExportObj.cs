/*
 * Gathers the exportable data of one AutoCAD MEP part and writes it as the children and attributes
 * of an object element in the binary XML file. The constructor does all reading up front: names
 * and id, insulation and lining values, a 16-value placement matrix, spline control points for
 * flex parts, one MepConnector per usable connector, and a list of catalog part data and
 * hyperlinks. WriteXml then only emits what was gathered, and skips the insulation, vertices,
 * connectors and properties elements when their data is zero or empty. Because construction calls
 * GetObject, it needs the transaction opened by the export command.
 */
using System;
using System.Collections.Generic;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.Aec.Building.DatabaseServices;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.Geometry;
using Autodesk.Aec.Building.ApplicationServices;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Runtime;
using bXMLManaged;
using RVTFabExchange;

namespace TellaZa
{
    internal partial class MepExportObj
	{

		/// <summary>
		/// The part's placement as 16 doubles, filled by GetMatrixArray and written as one
		/// SLX_MATRIX array.
		/// </summary>
		private double[] matrix;
		private Member memberObj;
		private Database mDatabase;
		private Autodesk.AutoCAD.DatabaseServices.TransactionManager mTransMgr;


		public string itemName { get; set; }
		public string sysName { get; set; }
		public string guid { get; set; }
		public string level { get; set; }
		public double insulationThickness { get; set; }
		public string insulationMaterial { get; set; }
		public double liningThickness { get; set; }
		/// <summary>
		/// Filled by getMepObjConnectors during construction. That method appends without clearing,
		/// so calling it again would add duplicates.
		/// </summary>
		public List<MepConnector> lstMepConnectors { get; set; }
		/// <summary>
		/// Name/value pairs in insertion order, part data fields first and hyperlinks after. Values
		/// are a boxed bool, double, int or string.
		/// </summary>
		public List<KeyValuePair<string, object>> lstMemberProperties { get; set; }

		/// <summary>
		/// Number of xyz triples held in flexPoints, which has 3 * flexPointCount values. It stays
		/// 0 for non-flex parts, and that is what makes WriteXml skip the vertices element.
		/// </summary>
		private int flexPointCount { get; set; }
		private double[] flexPoints { get; set; }

		public MepExportObj(Member member)
		{
			// Takes the active document's transaction manager, the one on which the export command
			// started its transaction.
			mDatabase = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Database;
			mTransMgr = mDatabase.TransactionManager;
			this.memberObj = member;
			this.lstMepConnectors = new List<MepConnector>();

            this.itemName = getMepObjItemName();
            this.sysName = getMepObjSystemName();
            this.guid = getMepObjID();
            this.level = getMepObjLevel();
            this.insulationThickness = getMepObjInsulationThickness();
            this.liningThickness = getMepObjLiningThickness();
            this.insulationMaterial = getMepObjInsulationMaterial();
            this.matrix = getObjectMatrix();

            // getFlexPoints sets flexPointCount itself, so the count and the array always match
            // for flex parts.
            if (Utils.isFlex(memberObj))
            {
                flexPoints = getFlexPoints();
            }
            else
            {
                this.flexPointCount = 0;
            }
            getMepObjConnectors();
            getMemberProperties();
        }


        private string getMepObjItemName()
        {
            string myPartType = memberObj.PartType.ToString();
            string myPartSubType = memberObj.PartSubType.ToString();

            // Joins the ToString text of the two enums as PartType_PartSubType.
            return myPartType + "_" + myPartSubType;

        }
		/// <summary>
		/// The value written as the GUID attribute is the text of the drawing's ObjectId, not a
		/// generated GUID. ObjectIds are only valid within the current drawing session.
		/// </summary>
		private string getMepObjID()
		{
            ObjectId id = memberObj.ObjectId;
            return id.ToString();
        }
		/// <summary>
		/// Returns the same text for every part; WriteXml writes it as the name inside the section
		/// element.
		/// </summary>
		private string getMepObjLevel()
		{
			return "Not Set";
		}
		private double getMepObjInsulationThickness()
        {
            return memberObj.InsulationThickness;
        }
		private double getMepObjLiningThickness()
        {
            return memberObj.LiningThickness;
        }
		/// <summary>
		/// Returns the same text for every part. It is written as the insulation type only when the
		/// thickness is above zero.
		/// </summary>
		private string getMepObjInsulationMaterial()
		{
			return "Material";
		}
		private double[] getObjectMatrix()
        {
            // Reads GeoEcs, the part's coordinate system matrix, through the Geo base type.
            return GetMatrixArray(((Autodesk.Aec.DatabaseServices.Geo)memberObj).GeoEcs);
        }



        /// <summary>
        /// Packs the matrix's coordinate system as four blocks of four values: the X, Y and Z axes,
        /// each followed by 0, then the origin followed by 1. An unrotated part at (5, 2, 0) gives
        /// 1,0,0,0, 0,1,0,0, 0,0,1,0, 5,2,0,1.
        /// </summary>
        private double[] GetMatrixArray(Matrix3d matrix3d)
        {
            double[] matrixValues = new double[16];


            CoordinateSystem3d coordSystem3d = matrix3d.CoordinateSystem3d;

            matrixValues[0] = coordSystem3d.Xaxis.X;
            matrixValues[1] = coordSystem3d.Xaxis.Y;
            matrixValues[2] = coordSystem3d.Xaxis.Z;
            matrixValues[3] = 0.0;

            matrixValues[4] = coordSystem3d.Yaxis.X;
            matrixValues[5] = coordSystem3d.Yaxis.Y;
            matrixValues[6] = coordSystem3d.Yaxis.Z;
            matrixValues[7] = 0.0;

            matrixValues[8] = coordSystem3d.Zaxis.X;
            matrixValues[9] = coordSystem3d.Zaxis.Y;
            matrixValues[10] = coordSystem3d.Zaxis.Z;
            matrixValues[11] = 0.0;

            matrixValues[12] = coordSystem3d.Origin.X;
            matrixValues[13] = coordSystem3d.Origin.Y;
            matrixValues[14] = coordSystem3d.Origin.Z;
            matrixValues[15] = 1.0;

            return matrixValues;

        }

        /// <summary>
        /// Copies the flex part's control points into a flat x,y,z array, so two points give six
        /// values. It is called only when Utils.isFlex holds, so a part that is not a DuctFlex is
        /// treated as a PipeFlex.
        /// </summary>
        private double[] getFlexPoints()
        {
            Autodesk.Aec.Building.Hvac.DatabaseServices.DuctFlex ductFlex = memberObj as Autodesk.Aec.Building.Hvac.DatabaseServices.DuctFlex;
            Autodesk.Aec.Building.Piping.DatabaseServices.PipeFlex pipeFlex = memberObj as Autodesk.Aec.Building.Piping.DatabaseServices.PipeFlex;

            Point3dCollection points = null;
            if (ductFlex != null)
            {
                points = ductFlex.Coordinates;
            }
            else
            {
                points = pipeFlex.Coordinates;
            }

            // Sets the shared count that WriteXml uses to step through the array three values at a
            // time.
            this.flexPointCount = points.Count;

            //set the new array to the correct size
            double[] flexPoints = new double[3 * flexPointCount];

            for (int i = 0; i < this.flexPointCount; i++)
            {
                Point3d thePoint = points[i];
                flexPoints[(i * 3)] = thePoint.X;
                flexPoints[(i * 3) + 1] = thePoint.Y;
                flexPoints[(i * 3) + 2] = thePoint.Z;
            }

            return flexPoints;
        }

        private void getMemberProperties()
        {
            // Replaces any earlier list. Part data is added before hyperlinks, and this fixes the
            // order of the written property elements.
            lstMemberProperties = new List<KeyValuePair<string, object>>();
            getPartData();
            getHyperLinks();
        }

        private void getPartData()
        {
            string defName = string.Empty;
            object defValue = null;


            // Each catalog field becomes one pair keyed by its Description. Duplicate descriptions
            // are kept as separate pairs.
            foreach (DataField field in PartManager.GetPartData(memberObj).DataFields)
            {
                defName = field.Description;

                switch (field.Type)
                {
                    case CatalogDataType.Boolean:
                        defValue = field.ValueBoolean;
                        break;
                    case CatalogDataType.Number:
                        defValue = field.ValueDouble;
                        break;
                    case CatalogDataType.Int:
                        defValue = field.ValueInteger;
                        break;
                    case CatalogDataType.String:
                        defValue = field.ValueString;
                        break;
                    default:
                        // For any other catalog type, the type's name is stored as a string, so
                        // writePropertyData writes it as a string property.
                        defValue = field.Type.ToString();
                        break;
                }
                lstMemberProperties.Add(new KeyValuePair<string, object>(defName, defValue));
            }
        }

        private void getHyperLinks()
        {
            if (memberObj.Hyperlinks.Count > 0)
            {
                int counter = 0;
                // Keys are numbered from 1 in collection order (Hyperlink1, Hyperlink2, and so
                // on), and each value is the link's display text.
                foreach (HyperLink hyperLink in memberObj.Hyperlinks)
                {
                    counter++;
                    lstMemberProperties.Add(new KeyValuePair<string, object>("Hyperlink" + counter.ToString(), hyperLink.DisplayString));
                }
            }
        }

        /// <summary>
        /// Adds a MepConnector for each connector that is not a curve connector and has a profile.
        /// The connector's node id becomes its index, which selects its layout coordinate system.
        /// </summary>
        public void getMepObjConnectors()
        {
            ConnectionComponentMemberCollection mepConns = this.memberObj.ConnectionComponentMembers;

            for (int i = 0; i < mepConns.Count; i++)
            {
                ConnectionComponentMember theConn = mepConns[i];

                if (theConn.IsCurveConnector == false)
                {
                    //let's ignore connectors that have been de-configured by having no componentid (aka: there is no profile definition associated to the connector.)
                    if (!theConn.ProfileId.IsNull)
                    {
                        MepConnector theMepConnector = new MepConnector(theConn, mTransMgr,this.memberObj, theConn.NodeId);
                        this.lstMepConnectors.Add(theMepConnector);
                    }
                }
            }
         }

        /// <summary>
        /// Writes into the object element that extractItemData already created, in a fixed order:
        /// GUID attribute, name, services/service, optional insulation with type and gauge, section
        /// with the level name, matrix, optional flex vertices, connectors, then properties.
        /// </summary>
        public void WriteXml(bXMLWrapper bXMLWriter, IntPtr slx_root)
        {
            bXMLWriter.SetTextAttribute(slx_root, (int)XmlTags.SLX_GUID, guid);


            IntPtr slx_name = bXMLWriter.AddChildElement(slx_root, (int)XmlTags.SLX_NAME);
            bXMLWriter.SetText(slx_name, itemName);

            IntPtr slx_services = bXMLWriter.AddChildElement(slx_root, (int)XmlTags.SLX_SERVICES);
            IntPtr slx_service_name = bXMLWriter.AddChildElement(slx_services, (int)XmlTags.SLX_SERVICE);
            bXMLWriter.SetText(slx_service_name, sysName);


            // Written only for a positive thickness; zero or negative skips the whole insulation
            // element.
            if(insulationThickness > 0)
            {
                IntPtr slx_insulation = bXMLWriter.AddChildElement(slx_root, (int)XmlTags.SLX_INSULATION);

                IntPtr slx_material = bXMLWriter.AddChildElement(slx_insulation, (int)XmlTags.SLX_TYPE);
                bXMLWriter.SetText(slx_material, insulationMaterial);

                IntPtr slx_thickness = bXMLWriter.AddChildElement(slx_insulation, (int)XmlTags.SLX_GAUGE);
                bXMLWriter.SetReal(slx_thickness, insulationThickness);
            }


            IntPtr slx_section = bXMLWriter.AddChildElement(slx_root, (int)XmlTags.SLX_SECTION);

            IntPtr slx_level = bXMLWriter.AddChildElement(slx_section, (int)XmlTags.SLX_NAME);
            bXMLWriter.SetText(slx_level, level); 


            if (this.matrix != null)
            {
                IntPtr slx_matrix = bXMLWriter.AddChildElement(slx_root, (int)XmlTags.SLX_MATRIX);
                // fixed pins the managed array so the pointer passed to the native writer stays
                // valid for the call. Code like this compiles only with unsafe code enabled.
                unsafe
                {
                    fixed (double* m = this.matrix)
                    {
                        bXMLWriter.SetRealArray(slx_matrix, m, 16);
                    }
                }
            }

            if (this.flexPointCount > 0)
            {
                IntPtr slx_curve = bXMLWriter.AddChildElement(slx_root, (int)XmlTags.SLX_VERTICES);
                bXMLWriter.SetAttribute(slx_curve, "key", "Flex spline controls");

                unsafe
                {
                    fixed (double* arr = this.flexPoints)
                    {
                        double* vPtr = arr;
                        // Writes one XYZ element per point. vPtr advances three doubles per point,
                        // so with flexPointCount 2 it reads offsets 0–2, then 3–5.
                        for (int i = 0; i < flexPointCount; i++)
                        {
                            IntPtr slx_vertex = bXMLWriter.AddChildElement(slx_curve, (int)XmlTags.SLX_XYZ);
                            bXMLWriter.SetRealArray(slx_vertex, vPtr, 3);
                            vPtr += 3;
                        }
                    }
                }
            }

            if (this.lstMepConnectors.Count > 0)
            {
                IntPtr slx_conns = bXMLWriter.AddChildElement(slx_root, (int)XmlTags.SLX_CONNECTORS);
                this.writeConnectorData(bXMLWriter, slx_conns);
            }


            if (this.lstMemberProperties.Count > 0)
            {
                IntPtr slx_props = bXMLWriter.AddChildElement(slx_root, (int)XmlTags.SLX_PROPERTIES);
                this.writePropertyData(bXMLWriter, slx_props);
            }
        }


        private void writeConnectorData(bXMLWrapper bXMLWriter, IntPtr slx_root)
        {
            foreach (MepConnector mepConn in this.lstMepConnectors)
            {
                mepConn.WriteXml(bXMLWriter, slx_root);
            }
        }

        private void writePropertyData(bXMLWrapper bXMLWriter, IntPtr slx_root)
        {
            object propVal = null;
            string propKey = string.Empty;
            Type dataType = null;

            // All properties share one group attribute, set on the properties element.
            bXMLWriter.SetTextAttribute(slx_root, (int)XmlTags.SLX_GROUP, "ACAD MEP Part Data");

            foreach (KeyValuePair<string, object> props in lstMemberProperties)
            {

                IntPtr slx_prop = bXMLWriter.AddChildElement(slx_root, (int)XmlTags.SLX_PROPERTY);
                propKey = props.Key;
                propVal = props.Value;
                // The runtime type chosen in getPartData or getHyperLinks picks the type attribute
                // and the setter. Anything that is not a double, int or bool is cast to string.
                dataType = propVal.GetType();

                bXMLWriter.SetTextAttribute(slx_prop, (int)XmlTags.SLX_NAME, propKey);

                if (dataType == typeof(double))
                {
                    bXMLWriter.SetTextAttribute(slx_prop, (int)XmlTags.SLX_TYPE, "real");
                    bXMLWriter.SetReal(slx_prop, (double)propVal);
                }
                else if (dataType == typeof(int))
                {
                    bXMLWriter.SetTextAttribute(slx_prop, (int)XmlTags.SLX_TYPE, "int");
                    bXMLWriter.SetInt(slx_prop, (int)propVal);
                }
                else if (dataType == typeof(bool))
                {
                    bXMLWriter.SetTextAttribute(slx_prop, (int)XmlTags.SLX_TYPE, "bool");
                    bXMLWriter.SetBool(slx_prop, (bool)propVal);
                }
                else
                {
                    bXMLWriter.SetTextAttribute(slx_prop, (int)XmlTags.SLX_TYPE, "string");
                    bXMLWriter.SetText(slx_prop, (string)propVal);
                }

            }
        }



    }
}
