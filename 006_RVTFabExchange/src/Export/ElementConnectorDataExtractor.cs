/*
 * Exports MEP elements and their connector data either to a plain text file or to a bXML document.
 * The constructor fixes the output unit factor, the output form and the optional name lookup.
 * ExtractData then walks the design elements followed by the graphics-only elements and builds one
 * ElementConnectorData for each family instance or MEP curve. The private helpers fill in its type
 * names, level, services, placement matrix and connector records. On the bXML path each element
 * also gets properties, optional graphics and compression, and the file is written in the finally
 * block, so it is produced even when the loop is cancelled.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using System.IO;

using Autodesk.Revit.UI;
using Autodesk.Revit.DB;
using Autodesk.Revit.DB.Mechanical;
using Autodesk.Revit.DB.Plumbing;

namespace RVTFabExchange.Export
{
    class ElementConnectorDataExtractor
    {
        private ExternalCommandData cmdData;
        private ElementSet designElements;
        private ElementSet graphicsElements;
        /// <summary>
        /// Set to true together with binary, and only for the ".RIF" format. It selects the bXML
        /// writer instead of the text StreamWriter.
        /// </summary>
        private bool xml;
        private bool binary;
        /// <summary>
        /// Converts Revit internal feet to output units: inches, or millimetres when metric (inches
        /// × 25.4). For example, 0.5 ft becomes 6 in or 152.4 mm.
        /// </summary>
        private readonly double conversionFactor;
        private string fileLocation;
        /// <summary>
        /// Left null when RevitMapping.dat is missing, which turns off type-name translation in
        /// ExtractData.
        /// </summary>
        private LookupFile lookupDict;

        /// <summary>
        /// Created in ExtractData and closed in its finally block.
        /// </summary>
        private ProgressForm progressForm;

        public ElementConnectorDataExtractor(ExternalCommandData CommandData,
            ElementSet dElements,
            ElementSet gElements,
            string FileLocation,
            bool UseMetric,
            string Format)
        {
            fileLocation = FileLocation;
            designElements = dElements;
            graphicsElements = gElements;
            cmdData = CommandData;

            if (UseMetric) { conversionFactor = 25.4 * Constants.FeetToInches; }
            else { conversionFactor = Constants.FeetToInches; }

            // The comparison is exact and case-sensitive, so any other value, such as ".rif",
            // leaves both flags false and selects text output.
            if (Format == ".RIF")
            {
                xml = true;
                binary = true;
            }

            // Only a missing mapping file is tolerated here; any other exception from reading it
            // propagates out of the constructor.
            try
            {
                lookupDict = new LookupFile("RevitMapping.dat");
                lookupDict.Read();
            }
            catch (FileNotFoundException)
            {
                lookupDict = null;
            }
        }

        /// <summary>
        /// Handles a connector joined to a duct or pipe through one of that host's non-end
        /// connectors. It returns the point on the host's end-to-end line that Geom.ClosestPoints
        /// pairs with a ray from this element's other end connector along that connector's normal.
        /// It returns null when no such host is found, when the call reports no result, or when a
        /// null is met along the way.
        /// </summary>
        private XYZ GetProjectedConnectorOrigin(
            Connector connector,
            ConnectorSet connectors)
        {
            XYZ origin = null;
            try
            {
                foreach (Connector c in connector.AllRefs)
                {
                    // Skips end-type references and references back to this same element, so only
                    // connections made to another element's non-end connectors are projected.
                    if (RevitUtils.IsEndConnector(c.ConnectorType) || c.Owner == connector.Owner) { continue; }

                    if (c.Owner is Duct || c.Owner is Pipe)
                    {
                        List<Connector> endConnectors =
                            GetEndPointConnectors(((MEPCurve)c.Owner).ConnectorManager.Connectors);
                        // The host line is defined by exactly two end connectors; a host with any
                        // other count is ignored.
                        if (endConnectors.Count != 2) { continue; }

                        // The ray starts at the first end connector of this element that is not
                        // the one being projected; for a two-ended element, that is the far end.
                        Connector opposing = GetOpposingConnector(connectors, connector);
                        if (opposing == null) { continue; }

                        XYZ dummy, closest;
                        // The arguments are the ray (origin and normal) and the host line (first
                        // end point plus the end-to-end vector). Only the second output point is
                        // kept, and the first reference that succeeds ends the search.
                        if (Geom.ClosestPoints(out dummy,
                            opposing.Origin, opposing.CoordinateSystem.BasisZ,
                            out closest,
                            endConnectors[0].Origin, endConnectors[1].Origin.Subtract(endConnectors[0].Origin)))
                        {
                            origin = closest;
                            break;
                        }
                    }
                }
            }
            catch (NullReferenceException) { origin = null; }
            catch (Autodesk.Revit.Exceptions.ArgumentNullException) { origin = null; }
            return origin;
        }

        /// <summary>
        /// Builds one ConnectorData in output units for each end connector. Each record holds the
        /// location, normal, width direction, optional projected origin, source flag and service
        /// label. Connectors whose shape is Invalid are dropped. ExtractData passes
        /// validateConnectorDims as true only for "Rectangular Duct" curves, and only then is the
        /// width-direction swap check run.
        /// </summary>
        private List<ConnectorData> ExtractElementConnectionData(
            ConnectorManager connectorManager,
            bool validateConnectorDims,
            bool useSharedCoords,
            Transform projectPositionTransform)
        {
            List<ConnectorData> connectors = new List<ConnectorData>();

            ConnectorSet connectorSet;
            // A null connector manager yields an empty list instead of an exception.
            try { connectorSet = connectorManager.Connectors; }
            catch (NullReferenceException) { return connectors; }

            ConnectorSetIterator iter = connectorSet.ForwardIterator();
            bool connectorDimMismatch = false;

            if (validateConnectorDims)
            {
                // Evaluated once for the whole element, so a single mismatch switches the width
                // direction of every rectangular connector it has.
                connectorDimMismatch = CorrectConnectorDims(connectorManager.Connectors);
            }

            while (iter.MoveNext())
            {
                Connector connector = (Connector)iter.Current;
                // Curve and other non-end connectors produce no record.
                if (!RevitUtils.IsEndConnector(connector.ConnectorType)) { continue; }

                ConnectorData connectorData = new ConnectorData();

                XYZ origin = connector.Origin;
                XYZ pOrigin = null;
                if (connector.IsConnected)
                {
                    // Only connected connectors get a projected origin; for the others
                    // ProjectedOrigin stays unset.
                    pOrigin = GetProjectedConnectorOrigin(connector, connectorSet);
                }

                switch (connector.Shape)
                {
                    // Inside the while loop this continue skips the rest of the iteration, so an
                    // Invalid connector adds nothing to the list.
                    case ConnectorProfileType.Invalid: continue;
                    case ConnectorProfileType.Round:
                        connectorData.Shape = "Round";
                        // Width and height are both the diameter. For example, a radius of 0.25 ft
                        // gives 0.5 ft, which is 6 in, or 152.4 mm when metric.
                        connectorData.Width = 2.0 * (connector.Radius) * conversionFactor;
                        connectorData.Height = 2.0 * (connector.Radius) * conversionFactor;
                        connectorData.NormalVector = connector.CoordinateSystem.BasisZ;
                        connectorData.WidthVector = connector.CoordinateSystem.BasisX;
                        connectorData.Location = origin * conversionFactor;
                        if (pOrigin != null) { connectorData.ProjectedOrigin = pOrigin * conversionFactor; }
                        break;
                    case ConnectorProfileType.Rectangular:
                        connectorData.Shape = "Rectangular";
                        connectorData.Width = (connector.Width) * conversionFactor;
                        connectorData.Height = (connector.Height) * conversionFactor;
                        connectorData.NormalVector = connector.CoordinateSystem.BasisZ;
                        // After a detected mismatch, BasisY is reported as the width direction so
                        // that width follows the rotated neighbour.
                        if (connectorDimMismatch)
                        {
                            connectorData.WidthVector = connector.CoordinateSystem.BasisY;
                        }
                        else
                        {
                            connectorData.WidthVector = connector.CoordinateSystem.BasisX;
                        }
                        connectorData.Location = origin * conversionFactor;
                        if (pOrigin != null) { connectorData.ProjectedOrigin = pOrigin * conversionFactor; }
                        break;
                    case ConnectorProfileType.Oval:
                        connectorData.Shape = "Oval";
                        connectorData.Width = (connector.Width) * conversionFactor;
                        connectorData.Height = (connector.Height) * conversionFactor;
                        connectorData.NormalVector = connector.CoordinateSystem.BasisZ;
                        connectorData.WidthVector = connector.CoordinateSystem.BasisX;
                        connectorData.Location = origin * conversionFactor;
                        if (pOrigin != null) { connectorData.ProjectedOrigin = pOrigin * conversionFactor; }
                        break;
                }

                // This moves the vectors chosen in the switch to the shared co-ordinates, so the
                // BasisY swap for mismatched rectangular connectors is kept.
                if (useSharedCoords)
                {
                    connectorData.NormalVector = projectPositionTransform.OfVector(
                        connector.CoordinateSystem.BasisZ);
                    connectorData.WidthVector = projectPositionTransform.OfVector(
                        connectorData.WidthVector);
                    // Points are scaled before OfPoint because the project transform was obtained
                    // with conversionFactor and so works on output-unit coordinates; the vectors
                    // above are only rotated.
                    connectorData.Location = projectPositionTransform.OfPoint(
                        origin * conversionFactor);
                    if (pOrigin != null)
                    {
                        connectorData.ProjectedOrigin = projectPositionTransform.OfPoint(
                            pOrigin * conversionFactor);
                    }
                }

                // Set for every connector, independent of shape.
                connectorData.Source = IsSource(connector);

                string type, name;
                // The label is "type_name". Cable tray connectors read it from the owner's Service
                // Type parameter, and other connectors from their mechanical or piping system. If
                // neither source matches, Service stays unset. For example, type SupplyAir and
                // name M1 give "SupplyAir_M1".
                if (RevitUtils.IsCableTrayDomain(connector.Domain) &&
                    GetSystemData(connector.Owner, out name, out type))
                {
                    connectorData.Service = type + "_" + name;
                }
                else if (GetSystemData(connector.MEPSystem, out name, out type))
                {
                    connectorData.Service = type + "_" + name;
                }

                connectors.Add(connectorData);
            }

            return connectors;
        }

        /// <summary>
        /// Reports whether any connected end connector faces a vertical end connector of another
        /// element with swapped rectangular dimensions. That is the case when the widths are equal
        /// but the X axes are not parallel, or when the widths differ but the X axes are parallel.
        /// The method returns on the first such pair, so reaching the end means no pair matched and
        /// false is returned.
        /// </summary>
        private bool CorrectConnectorDims(ConnectorSet connectors)
        {
            bool fCorrect = false;
            foreach (Connector connector in connectors)
            {
                if (!connector.IsConnected || !RevitUtils.IsEndConnector(connector.ConnectorType)) { continue; }
                foreach (Connector refConnector in connector.AllRefs)
                {
                    try
                    {
                        if (!RevitUtils.IsEndConnector(refConnector.ConnectorType)) { continue; }
                        if (refConnector != connector)
                        {
                            // Only neighbours whose normal is exactly vertical (BasisZ.Z of ±1)
                            // are compared, and the parallel test also requires an exact |dot| of
                            // 1.
                            if (Math.Abs(refConnector.CoordinateSystem.BasisZ.Z) == 1)
                            {
                                bool isCorrectRotation =
                                    Math.Abs(connector.CoordinateSystem.BasisX.DotProduct(
                                    refConnector.CoordinateSystem.BasisX)) == 1.0;
                                // Example: widths 0.5 and 0.5 with perpendicular X axes (dot 0)
                                // give true; widths 0.5 and 0.333 with parallel axes also give
                                // true; equal widths with parallel axes give false.
                                fCorrect = (refConnector.Width == connector.Width && !isCorrectRotation) ||
                                    (refConnector.Width != connector.Width && isCorrectRotation);
                            }
                        }
                        if (fCorrect) { return true; }
                    }
                    catch (NullReferenceException) { }
                }
            }
            return fCorrect;
        }

        /// <summary>
        /// Returns the first end connector in the set other than pConnector, or null when there is
        /// none. For a two-ended element this is the opposite end.
        /// </summary>
        private Connector GetOpposingConnector(
            ConnectorSet connectors,
            Connector pConnector)
        {
            foreach (Connector connector in connectors)
            {
                if (RevitUtils.IsEndConnector(connector.ConnectorType) && connector != pConnector)
                {
                    return connector;
                }
            }
            return null;
        }

        /// <summary>
        /// Keeps only end connectors, in the set's iteration order.
        /// </summary>
        private List<Connector> GetEndPointConnectors(ConnectorSet connectors)
        {
            List<Connector> connectorsList = new List<Connector>();

            foreach (Connector connector in connectors)
            {
                if (RevitUtils.IsEndConnector(connector.ConnectorType))
                {
                    connectorsList.Add(connector);
                }
            }

            return connectorsList;
        }

        /// <summary>
        /// Fills parallel name and type arrays with distinct services from the physical and end
        /// connectors, with the best candidate first. highestConnectionStatus records what holds
        /// the front slot: 0 means nothing yet, 1 means a named unconnected service, and 2 means a
        /// named connected service. Later entries are appended.
        /// </summary>
        private void GetConnectorSystemData(ConnectorSet connectors, ElementConnectorData data)
        {
            int highestConnectionStatus = 0;
            List<string> names = new List<string>();
            List<string> types = new List<string>();

            foreach (Connector connector in connectors)
            {
                if (RevitUtils.IsPhysicalConnector(connector.ConnectorType)
                    || RevitUtils.IsEndConnector(connector.ConnectorType))
                {
                    string sName, sType;
                    bool fType = false;
                    bool fName = false;
                    bool fConnected = connector.IsConnected;

                    // There are three sources: the cable tray Service Type parameter; an undefined
                    // duct or pipe system type, which gives "Undefined" with an empty name and
                    // never takes the front slot; or the connector's mechanical or piping system.
                    if (RevitUtils.IsCableTrayDomain(connector.Domain) && GetSystemData(connector.Owner, out sName, out sType))
                    {
                        fType = true;
                        fName = true;
                    }
                    else if (
                        (connector.Domain == Domain.DomainHvac && connector.DuctSystemType == Autodesk.Revit.DB.Mechanical.DuctSystemType.UndefinedSystemType) ||
                        (connector.Domain == Domain.DomainPiping && connector.PipeSystemType == Autodesk.Revit.DB.Plumbing.PipeSystemType.UndefinedSystemType))
                    {
                        sType = "Undefined";
                        sName = string.Empty;
                        fType = true;
                        fName = false;
                    }
                    else if (GetSystemData(connector.MEPSystem, out sName, out sType))
                    {
                        fType = true;
                        fName = true;
                    }

                    // Duplicates are checked against names only, so two connectors with the same
                    // name but different types add just one entry.
                    if (fType && !names.Contains(sName))
                    {
                        // Trace: A is unconnected "S1", B is connected "S2" and C is connected
                        // "S3". A goes to the front with status 1. B is inserted ahead of it with
                        // status 2. C is appended, giving S2, S1, S3.
                        if (fConnected && fName && highestConnectionStatus < 2)
                        {
                            names.Insert(0, sName);
                            types.Insert(0, sType);
                            highestConnectionStatus = 2;
                        }
                        else if (fName && !fConnected && highestConnectionStatus < 1)
                        {
                            names.Insert(0, sName);
                            types.Insert(0, sType);
                            highestConnectionStatus = 1;
                        }
                        else
                        {
                            names.Add(sName);
                            types.Add(sType);
                        }
                    }
                }
            }

            // The arrays stay aligned because each insert or add touches both lists at the same
            // position. When nothing matched, both arrays are empty.
            data.service_names = names.ToArray();
            data.service_types = types.ToArray();
        }

        /// <summary>
        /// Uses the curve's own system to fill one-element arrays. When the curve has no mechanical
        /// or piping system, those arrays are replaced by the per-connector lists.
        /// </summary>
        private void GetMepCurveSystemData(MEPCurve mepCurve, ElementConnectorData data)
        {
            data.service_names = new string[1];
            data.service_types = new string[1];

            if (!GetSystemData(mepCurve.MEPSystem, out data.service_names[0], out data.service_types[0]))
            {
                GetConnectorSystemData(mepCurve.ConnectorManager.Connectors, data);
            }
        }

        /// <summary>
        /// Finds the first parameter in the Identity Data group whose name is "Service Type",
        /// ignoring case. The name is the fixed cable tray system name and the type is the
        /// parameter's string. Otherwise both outputs are null and the method returns false.
        /// </summary>
        private bool GetSystemData(Element element, out string system_name, out string system_type)
        {
            system_name = null;
            system_type = null;

            foreach (Parameter parameter in element.Parameters)
            {
                if (parameter.Definition.ParameterGroup == BuiltInParameterGroup.PG_IDENTITY_DATA &&
                    string.Compare(parameter.Definition.Name,"Service Type", true) == 0 )
                {
                    system_name = RevitUtils.CableTraySystemName();
                    system_type = parameter.AsString();
                    return true;
                }
            }
            return false;
        }

        /// <summary>
        /// Only mechanical and piping systems count, and their SystemType enum name becomes the
        /// type. A null system or any other system kind gives false with null outputs.
        /// </summary>
        private bool GetSystemData(MEPSystem mepSystem, out string system_name, out string system_type)
        {
            system_name = null;
            system_type = null;

            if (mepSystem != null)
            {
                MechanicalSystem mechanicalSystem = mepSystem as MechanicalSystem;
                PipingSystem pipingSystem = mepSystem as PipingSystem;

                if (mechanicalSystem != null)
                {
                    system_name = mechanicalSystem.Name;
                    system_type = mechanicalSystem.SystemType.ToString();
                    return true;
                }
                else if (pipingSystem != null)
                {
                    system_name = pipingSystem.Name;
                    system_type = pipingSystem.SystemType.ToString();
                    return true;
                }
            }
            return false;
        }

        /// <summary>
        /// Only outward-flowing connectors can be sources. On base equipment, the connector must
        /// sit at the system's base equipment connector. Otherwise, the owner must be a family
        /// instance listed in the system and have a connector at the same origin whose system has
        /// the same name.
        /// </summary>
        private bool IsSource(Connector connector)
        {
            MEPSystem system = connector.MEPSystem;
            if (system != null)
            {
                Element owner = connector.Owner;
                Element baseEquip = system.BaseEquipment;

                // Elements are matched by their integer id values.
                if (owner != null && baseEquip != null && owner.Id.IntegerValue == (baseEquip.Id).IntegerValue)
                {
                    Connector baseConnector = system.BaseEquipmentConnector;
                    if (connector.Direction == FlowDirectionType.Out && baseConnector != null)
                    {
                        if (baseConnector.Origin.IsAlmostEqualTo(connector.Origin))
                        {
                            return true;
                        }
                    }
                }

                else
                {
                    foreach (Element element in system.Elements)
                    {
                        if (element.Id.IntegerValue == owner.Id.IntegerValue)
                        {
                            if (element is FamilyInstance fi)
                            {
                                foreach (Connector ic in fi.MEPModel.ConnectorManager.Connectors)
                                {
                                    if (ic.Origin.IsAlmostEqualTo(connector.Origin) &&
                                        system.Name == ic.MEPSystem.Name && connector.Direction == FlowDirectionType.Out)
                                    {
                                        return true;
                                    }
                                }
                            }

                        }
                    }
                }
            }

            return false;
        }

        /// <summary>
        /// Writes every selected element to fileLocation. useSharedCoords moves all positions and
        /// directions into the project's shared coordinates.
        /// </summary>
        public void ExtractData(bool useSharedCoords)
        {
            StreamWriter textWriter = null;
            bXMLManaged.bXMLWrapper bXMLWriter = null;
            ElementGraphicsExtractor graphicsExtractor = null;
            ElementPropertiesExtractor propertiesExtractor = null;
            IntPtr slx_root = IntPtr.Zero;

            bool orientationMismatch = false;
            bool fFamilyInstance = false;
            ConnectorManager connectorManager = null;
            ElementConnectorData data = null;
            Transform projectPositionTransform = null;

            if (xml)
            {
                bXMLWriter = new bXMLManaged.bXMLWrapper(fileLocation, (int)XmlTags.NO_OF_TAGS);
            }
            else
            {
                textWriter = new StreamWriter(fileLocation);
            }

            // The transform is obtained with conversionFactor, so that every caller applies it to
            // points that are already scaled to output units.
            if (useSharedCoords)
            {
                RevitUtils.GetProjectLocationPos(cmdData.Application.ActiveUIDocument.Document,
                    conversionFactor, out projectPositionTransform);
            }

            try
            {
                // isMetric comes from the document's display unit system and is independent of the
                // UseMetric value passed to this class's constructor.
                bool isMetric = cmdData.Application.ActiveUIDocument.Document.DisplayUnitSystem == DisplayUnit.METRIC;
                graphicsExtractor = new ElementGraphicsExtractor(cmdData, ViewDetailLevel.Fine, bXMLWriter, isMetric);
                if (xml)
                {
                    // The tag array is set up before any element is created. Every object is then
                    // added under SLX_DOC/SLX_OBJECTS.
                    bXmlUtils.InitTagArray(bXMLWriter);
                    IntPtr slx_root_graph = bXMLWriter.AddRootElement((int)XmlTags.SLX_DOC);
                    slx_root = bXMLWriter.AddChildElement(slx_root_graph, (int)XmlTags.SLX_OBJECTS);

                    propertiesExtractor = new ElementPropertiesExtractor(cmdData, bXMLWriter, isMetric);

                }
                // Design elements come first, then graphics elements not already among them, so an
                // element in both sets appears once. For example, design {A,B} and graphics {B,C}
                // give A, B, C.
                IEnumerable<Element> elements = from Element element in designElements select element;
                if (elements.Count() != 0)
                {
                    elements = elements.Concat(
                        from Element element in graphicsElements where !designElements.Contains(element) select element);
                }
                else
                {
                    elements = from Element element in graphicsElements select element;
                }

                progressForm = new ProgressForm();
                // The maximum equals the number of elements processed, so one PerformStep per
                // element fills the bar.
                progressForm.progressBar.Maximum = elements.Count();
                progressForm.Show(Application.Revit_hWnd == IntPtr.Zero ? null : new WindowHandle(Application.Revit_hWnd));

                foreach (Element element in elements)
                {
                    // Per-element state is reset so that nothing carries over from the previous
                    // element.
                    fFamilyInstance = false;
                    connectorManager = null;
                    data = null;
                    orientationMismatch = false;

                    progressForm.progressBar.PerformStep();
                    // DoEvents lets the progress form repaint and register a click on Cancel.
                    System.Windows.Forms.Application.DoEvents();

                    // Returning here still runs the finally block, so the file holds the elements
                    // done so far.
                    if (progressForm.Canceled) { return; }

                    FamilyInstance familyInstance = element as FamilyInstance;
                    if (familyInstance != null)
                    {
                        fFamilyInstance = true;
                        data = new ElementConnectorData();
                        data.type1 = (familyInstance.Symbol.Family).Name;
                        data.type2 = (familyInstance).Name;

                        Level level = cmdData.Application.ActiveUIDocument.Document.GetElement(
                            (familyInstance).LevelId) as Level;
                        if (level != null)
                        {
                            data.Level = level.Name;
                        }

                        ConnectorSet connectors = null;

                        // Any exception while reading the MEP model is treated as no connectors,
                        // and the service arrays are then left unset.
                        try
                        {
                            if (familyInstance.MEPModel != null)
                            {
                                connectorManager = familyInstance.MEPModel.ConnectorManager;
                                connectors = connectorManager.Connectors;
                            }
                        }
                        catch (Exception)
                        {
                            connectorManager = null;
                            connectors = null;
                        }

                        if (connectorManager != null && connectors != null)
                        {
                            GetConnectorSystemData(connectors, data);
                        }

                        // The matrix is worked out on both paths; only the bXML path writes it.
                        data.matrix = graphicsExtractor.GetFamilyInstanceMatrix(
                                element, useSharedCoords, projectPositionTransform);
                    }
                    // The flag also marks MEP curves as handled. Elements that are neither family
                    // instances nor MEP curves produce no output.
                    if (!fFamilyInstance)
                    {
                        MEPCurve mepCurve = element as MEPCurve;
                        if (mepCurve != null)
                        {
                            fFamilyInstance = true;
                            data = new ElementConnectorData();
                            connectorManager = mepCurve.ConnectorManager;

                            // For HVAC curves, type1 is the shape string plus the class name, such
                            // as "Rectangular Duct". For other curves it is the class name alone,
                            // such as "Pipe".
                            if (RevitUtils.GetMepDomainFromConnector(connectorManager) == Domain.DomainHvac)
                            {
                                data.type1 = RevitUtils.GetMepShapeStringFromConnector(connectorManager).Trim()
                                    + " " + mepCurve.GetType().Name.Trim();
                            }
                            else
                            {
                                data.type1 = mepCurve.GetType().Name.Trim();
                            }
                            data.type2 = string.Empty;
                            if (mepCurve.ReferenceLevel != null)
                            {
                                data.Level = mepCurve.ReferenceLevel.Name;
                            }

                            // only fexible duct and pipe have this property
                            FlexDuct flexDuct = element as FlexDuct;
                            FlexPipe flexPipe = element as FlexPipe;
                            if (flexDuct != null || flexPipe != null)
                            {
                                // Spline control points are stored flat as x,y,z triples in output
                                // units, placed like the connectors. For example, 4 points give 12 doubles.
                                data.splineControlCount = (flexDuct != null) ? flexDuct.Points.Count : flexPipe.Points.Count;
                                data.splineControls = new double[data.splineControlCount * 3];
                                for (int i = 0; i < data.splineControlCount; i++)
                                {
                                    XYZ point = ((flexDuct != null) ? flexDuct.Points[i] : flexPipe.Points[i]) * conversionFactor;
                                    if (useSharedCoords) { point = projectPositionTransform.OfPoint(point); }
                                    data.splineControls[i * 3] = point.X;
                                    data.splineControls[i * 3 + 1] = point.Y;
                                    data.splineControls[i * 3 + 2] = point.Z;
                                }
                            }

                            // Only the exact "Rectangular Duct" value enables the dimension check.
                            // This runs before name translation, so translation has no effect on
                            // it.
                            orientationMismatch = data.type1 == "Rectangular Duct";

                            connectorManager = mepCurve.ConnectorManager;
                            GetMepCurveSystemData(mepCurve, data);

                            if (connectorManager.Connectors.Size > 0)
                            {
                                ConnectorSetIterator connectorIterator = connectorManager.Connectors.ForwardIterator();
                                // Reset followed by MoveNext positions the iterator on the first
                                // connector of the set.
                                connectorIterator.Reset();
                                connectorIterator.MoveNext();
                                Connector connector = (Connector)connectorIterator.Current;

                                if (connector != null)
                                {
                                    // The placement uses the reversed connector normal as X, and
                                    // the connector's X and Y axes as Y and Z.
                                    Transform transform = Transform.Identity;
                                    transform.BasisX = -connector.CoordinateSystem.BasisZ;
                                    transform.BasisY = connector.CoordinateSystem.BasisX;
                                    transform.BasisZ = connector.CoordinateSystem.BasisY;

                                    if (useSharedCoords)
                                    {
                                        // On the shared-coordinates path the connector position
                                        // is moved to the shared co-ordinates.
                                        transform.Origin = projectPositionTransform.OfPoint(
                                            connector.CoordinateSystem.Origin * conversionFactor);
                                        transform.BasisX = projectPositionTransform.OfVector(
                                            transform.BasisX);
                                        transform.BasisY = projectPositionTransform.OfVector(
                                            transform.BasisY);
                                        transform.BasisZ = projectPositionTransform.OfVector(
                                            transform.BasisZ);
                                    }
                                    else
                                    {
                                        transform.Origin = connector.CoordinateSystem.Origin *
                                            conversionFactor;
                                    }

                                    data.matrix = graphicsExtractor.GetMatrixArray(transform);
                                }
                            }
                        }
                    }

                    if (fFamilyInstance)
                    {
                        data.guid = element.UniqueId;

                        if (lookupDict != null)
                        {
                            // The key is type1 and type2 joined by an underscore. A pipe, for
                            // example, looks up "Pipe_" because its type2 is empty. A hit replaces
                            // type1 and clears type2.
                            string translatedName = lookupDict.Lookup(data.type1.Trim() + "_" + data.type2.Trim());
                            if (translatedName != null)
                            {
                                data.type1 = translatedName;
                                data.type2 = string.Empty;
                            }
                        }

                        // data.connectors is assigned only here.
                        if (connectorManager != null && connectorManager.Connectors.Size > 0)
                        {
                            data.connectors = ExtractElementConnectionData(
                                        connectorManager, orientationMismatch, useSharedCoords,
                                        projectPositionTransform);
                        }

                        if (xml)
                        {
                            // Thicknesses are rounded to 2 decimals in output units; for example,
                            // 0.083333 ft becomes 1 in.
                            data.InsulationThickness = Math.Round(RevitUtils.GetInsulationThickness(element) *
                                                conversionFactor, 2);
                            data.LiningThickness = Math.Round(RevitUtils.GetLiningThickness(element) *
                                                conversionFactor, 2);

                            // Within each object, the record is written first, then its
                            // properties, then optional graphics; the finished node is compressed
                            // last.
                            IntPtr slx_component = bXMLWriter.AddChildElement(slx_root, (int)XmlTags.SLX_OBJECT);
                            data.WriteXml(bXMLWriter, slx_component);
                            propertiesExtractor.Write(element, slx_component);

                            if (graphicsElements.Contains(element))
                            {
                                graphicsExtractor.WriteGraphics(element, slx_component, useSharedCoords, projectPositionTransform);
                            }

                            bXMLWriter.bXMLElement_Compress(slx_component);
                        }
                        else
                        {
                            // Text output includes only elements that have at least one connector
                            // record.
                            if (data.connectors.Count > 0)
                            {
                                data.Write(textWriter);
                            }
                        }
                    }
                }
            }
            finally
            {
                // The output is written whether the loop completed, was cancelled or threw.
                if (xml)
                {
                    if (binary)
                    {
                        bXMLWriter.bXMLFile_WriteBinary();
                    }
                    else
                    {
                        bXMLWriter.bXMLFile_WriteXML();
                    }
                }
                else
                {
                    textWriter.Flush();
                    textWriter.Close();
                }

                if (progressForm != null) { progressForm.Close(); }
            }
        }
    }
}
