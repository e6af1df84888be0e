/*
 * Imports the objects of one binary XML fabrication file into the active Revit document as ducts,
 * pipes, cable trays, flex curves and MEP family instances, then connects them and groups them
 * into MEP systems. The constructor reads the file. ReadMappings must run next, because it fills
 * the per-name item list and the object count that ReadItems needs for matching and for the
 * progress bar. ReadItems walks the object list four times (equipment, fittings without take-offs
 * and caps, curves, then take-offs and caps) and creates each object in its own sub-transaction,
 * recording its GUID in handledItems so later passes skip it. The connectors, curve segments and
 * system candidates gathered along the way are shared: take-offs look up curves made earlier, and
 * the closing steps join neighbours from the file's connection references and create systems from
 * the candidates.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using Autodesk.Revit.DB;
using Autodesk.Revit.DB.Mechanical;
using Autodesk.Revit.DB.Plumbing;
using Autodesk.Revit.UI;
using bXMLManaged;

namespace RVTFabExchange.Import
{
    /// <summary>
    /// One reader per file. The curve-type caches live as long as the reader, while ReadItems
    /// recreates the handled-item map, the connector dictionary and the created-element lists at
    /// the start of every run.
    /// </summary>
    class RIFReader
    {
        /// <summary>
        /// When true, ReadFamilyItems keeps the stub curves built for a rebuilt fitting and deletes
        /// the fitting instead, and ReadItems skips the unhandled-object report, auto-join,
        /// neighbour connection and system creation.
        /// </summary>
        private bool create_ADN_sample_ducts = false;
        /// <summary>
        /// Curve-type caches, each filled on first use by the matching f...GetType helper and
        /// reused for the rest of the reader's lifetime.
        /// </summary>
        private DuctType ductTypeRect = null;
        private DuctType ductTypeRound = null;
        private DuctType ductTypeOval = null;
        /// <summary>
        /// Shared by rectangular and oval flex ducts, so whichever of those two shapes is asked for
        /// first decides the type used for both.
        /// </summary>
        private FlexDuctType flexDuctTypeRect = null;
        private FlexDuctType flexDuctTypeRound = null;
        private PipeType pipeType = null;
        private FlexPipeType flexPipeType = null;

        /// <summary>
        /// Wraps the binary file read in the constructor; every node is locked before its children
        /// or data are read and unlocked with false afterwards.
        /// </summary>
        private bXMLWrapper bXMLReader = null;
        /// <summary>
        /// Positions of connectors on created elements, keyed through XyzComparer, so transitions
        /// and take-offs can find an already placed neighbour by location. The first element
        /// registered at a position keeps that slot.
        /// </summary>
        private Dictionary<XYZ, CreatedConnector> connectorDictionary = null;
        /// <summary>
        /// Straight segments of the rigid and flex curves made by ReadMEPCurveItems, stored with
        /// the file's end points; GetVirtualPOrigin and CreateTakeOff search them for the curve
        /// that owns a take-off.
        /// </summary>
        private List<CreatedCurveSegment> createdCurveSegments = null;
        /// <summary>
        /// Family instances placed by ReadFamilyItems, kept in placement order for the geometric
        /// neighbour sweep.
        /// </summary>
        private List<FamilyInstance> createdFamilyInstances = null;
        /// <summary>
        /// File GUID to created element id and file connectors. A GUID present here is skipped by
        /// every later pass and by the unhandled-object report, and the stored connectors drive
        /// checkImportedNeighbours.
        /// </summary>
        private Dictionary<string, HandledItem> handledItems = null;
        /// <summary>
        /// Existing systems of the document, loaded on the first call of CheckMEPSystemCandidates
        /// and then reused.
        /// </summary>
        private List<MEPSystem> MEPSystems = null;
        /// <summary>
        /// Named system groups of connectors, collected by ReadFamilyItems over all its passes and
        /// turned into systems by CheckMEPSystemCandidates.
        /// </summary>
        private List<ImpSystemCandidate> impSystemCandidates = null;
        /// <summary>
        /// Ids of vertical cable trays whose width direction was checked at creation; created
        /// lazily when the first one appears.
        /// </summary>
        private List<ElementId> lstCableTrayCheck = null;
        /// <summary>
        /// Created anew by each ReadItems run; its Canceled flag is polled inside every per-object
        /// mapping loop.
        /// </summary>
        private ProgressForm progressForm = null;
        /// <summary>
        /// Filled by ReadMappings, which also fills impFamilyItemMapping; both stay null until
        /// then.
        /// </summary>
        private MappingFamilyDictionary mappingFamilyDictionary = null;
        private List<ImpItem> impFamilyItemMapping = null;
        /// <summary>
        /// Number of children of the objects node, set by ReadMappings and used as the progress bar
        /// maximum.
        /// </summary>
        private int manyImpObjs = 0;
        /// <summary>
        /// Selects the TransformInstance path for elbows in ReadFamilyItems instead of rebuilding
        /// them through InsertFitting.
        /// </summary>
        private bool useNewFamilyInstanceForElbows = true;
        /// <summary>
        /// Reports every object whose GUID never reached handledItems. ReadItems calls it after all
        /// four passes, so an object created in a later pass is not reported.
        /// </summary>
        private void CheckUnhandledElems(System.IntPtr objects_xml)
        {
            List<string> alreadyThrown = new List<string>();
            int manyObjects = bXMLReader.ChildCount(objects_xml);
            for (int i = 0; i < manyObjects; i++)
            {
                System.IntPtr object_xml = bXMLReader.GetChildByIndex(objects_xml, i);
                // Each object node is locked while its attributes and children are read and
                // unlocked below, whether or not it was reported.
                bXMLReader.Lock(object_xml);
                string guid = bXMLReader.GetTextAttribute(object_xml, (int)XmlTags.SLX_GUID);
                if (!handledItems.ContainsKey(guid))
                {
                    System.IntPtr idName_xml = bXMLReader.GetChildByTag(object_xml, (int)XmlTags.SLX_NAME);
                    string idName = bXMLReader.GetTextData(idName_xml);
                    alreadyThrown.Add(idName);
                    ImportCmd.Reports.AddNewItem(string.Format("'{0}' not imported.", idName));
                }
                bXMLReader.Unlock(object_xml, false);
            }
        }

        /// <summary>
        /// Returns the first Revit connector whose origin is within 1.0 (feet, the API's length
        /// unit) of the file connector's origin and whose Z axis points the same way as the file
        /// out vector; null when none qualifies. The position test is loose, the direction test is
        /// not.
        /// </summary>
        private Connector FindConnector(ConnectorManager connMgr, ImpConnector impConnector)
        {
            foreach (Connector connector in connMgr.Connectors)
            {
                XYZ origin2 = connector.Origin;
                XYZ vector0 = connector.CoordinateSystem.BasisZ;
                if (impConnector.Origin.IsAlmostEqualTo(origin2, 1.0)
                    && impConnector.OutVec.IsCodirectionalTo(vector0))
                {
                    return connector;
                }
            }
            return null;
        }


        /// <summary>
        /// Curves own their connector manager directly; family instances reach it through MEPModel.
        /// Any other element kind gives null, which callers treat as a reason to skip the
        /// connector.
        /// </summary>
        private ConnectorManager GetConnectorManager(ElementId id)
        {
            Element element = ImportCmd.ActiveDocument.GetElement(id);
            ConnectorManager connMgr = null;
            MEPCurve curve = element as MEPCurve;
            FamilyInstance family = element as FamilyInstance;
            if (curve != null)
            {
                connMgr = curve.ConnectorManager;
            }
            else if (family != null)
            {
                connMgr = family.MEPModel.ConnectorManager;
            }
            return connMgr;
        }

        /// <summary>
        /// Joins two connectors when the first is still open and lies on the second one's out line
        /// close to its origin. Example: second connector at (0,0,0) facing (1,0,0), first at
        /// (0.5,0,0): the projection is (0.5,0,0), the offset from the line is zero, the distance
        /// to the second origin is 0.5 &lt; 1.0, so the two are connected.
        /// </summary>
        private bool CheckGeometryAndConnect(Connector c, Connector c2, string assertName)
        {
            // A connector that already has a partner on another element is left alone.
            if (this.GetConnectedConnector(c) == null)
            {
                XYZ orgC = c.Origin;
                if ((orgC - c2.Origin).GetLength() < 1.0)
                {
                    // The second connector's out line is built from its origin one unit along its
                    // Z axis; ClosestLinePointTo projects onto the line through those points.
                    LineSegment vectorOfConnector2 = new LineSegment(c2.Origin, c2.Origin + c2.CoordinateSystem.BasisZ);
                    XYZ orgClosest;
                    vectorOfConnector2.ClosestLinePointTo(orgC, out orgClosest);
                    XYZ closestDistVec = orgClosest - orgC;
                    XYZ c2Dist = orgClosest - c2.Origin;
                    // The first origin must lie on that line (zero distance) and its projection
                    // must stay within 1.0 of the second origin; a sideways offset of any size
                    // rejects the pair.
                    if (Geom.IsZero(closestDistVec.GetLength())
                      && (c2Dist.GetLength() < 1.0))
                    {
                        // Only a curve end can be moved, so whichever side is owned by a curve is
                        // snapped onto the projected point before ConnectTo; with two family
                        // instances nothing is moved.
                        if (c.Owner is MEPCurve)
                        {
                            c.Origin = orgClosest;
                        }
                        else if (c2.Owner is MEPCurve)
                        {
                            c2.Origin = orgClosest;
                        }
                        c2.ConnectTo(c);
                    }
                }
            }
            return false;
        }

        /// <summary>
        /// Resolves one file connector's connection reference (GUID and connector index of the
        /// neighbour) to Revit connectors on both sides and hands them to CheckGeometryAndConnect.
        /// Every missing piece, from the reference to the neighbour's manager, ends the attempt
        /// quietly.
        /// </summary>
        private void checkImportedNeighbour(KeyValuePair<string, HandledItem> kvp, ImpConnector impConnector)
        {
            if (impConnector.Connection == null)
                return;
            ConnectorManager containerConnMgr = this.GetConnectorManager(kvp.Value.Id);
            if (containerConnMgr == null)
                return;
            Connector connector = this.FindConnector(containerConnMgr, impConnector);
            if (connector == null)
                return;

            string connected = string.Empty;
            HandledItem connectedItem;
            // Only neighbours that were imported are considered; a reference to an object that was
            // not created leaves the connector open.
            if (handledItems.TryGetValue(impConnector.Connection.Guid, out connectedItem))
            {
                if (connectedItem.Connectors == null)
                    return;
                string connectedItemName = RevitUtils.GetElementName(connectedItem.Id);
                ConnectorManager connectedConnMgr = this.GetConnectorManager(connectedItem.Id);
                if (connectedConnMgr == null)
                    return;

                // The descriptive text is passed along only as the name argument of
                // CheckGeometryAndConnect.
                string connector_text = String.Format("'{0}' on Connector '{1}'", RevitUtils.GetElementName(kvp.Value.Id), impConnector.Index);
                foreach (ImpConnector impConnectorConnected in connectedItem.Connectors)
                {
                    // The neighbour's file connector is chosen by the index stored in the
                    // reference, then found in Revit by position and direction.
                    if (impConnectorConnected.Index == impConnector.Connection.Index)
                    {
                        Connector connectedConnector = this.FindConnector(connectedConnMgr, impConnectorConnected);
                        if (connectedConnector != null)
                        {
                            this.CheckGeometryAndConnect(connector,
                                connectedConnector, connector_text);
                        }
                        // Only the first file connector with the referenced index is tried,
                        // whether or not a Revit connector was found for it.
                        return;
                    }
                }
            }
        }

        /// <summary>
        /// Goes through every handled item and tries to join each of its file connectors to the
        /// neighbour named in the file. A failure on one connector is ignored and the next is
        /// tried; a failure on the item as a whole is reported and the loop moves on.
        /// </summary>
        private void checkImportedNeighbours()
        {
            foreach (KeyValuePair<string, HandledItem> kvp in this.handledItems)
            {
                try
                {
                    // Items whose element no longer exists are skipped, for instance a fitting
                    // deleted after registration on the sample-duct path of ReadFamilyItems.
                    if (ImportCmd.ActiveDocument.GetElement(kvp.Value.Id) == null
                        || kvp.Value.Connectors == null)
                    {
                        continue;
                    }
                    foreach (ImpConnector impConnector in kvp.Value.Connectors)
                    {
                        try
                        {
                            this.checkImportedNeighbour(kvp, impConnector);
                        }
                        catch (Exception)
                        {
                        }
                    }
                }
                catch (Exception ex)
                {
                    ImportCmd.Reports.AddError(false, "Exception occurs in checkImportedNeighbours:\n" + ex.Message);
                }
            }
        }

        /// <summary>
        /// Joins open connectors purely by geometry in three sweeps: curve to curve, family
        /// instance to curve with a tight tolerance, then family instance to curve again with a
        /// wide one. Each sweep skips connectors already joined, so pairs found by a tighter sweep
        /// are not redone by a looser one.
        /// </summary>
        private void checkNeighboursBasedOnGeometry()
        {
            try
            {
                // Curve ends are paired when their origins are within 0.1 and the first origin
                // projects onto the second end's out line within 0.06 of that end.
                foreach (CreatedCurveSegment curveSegment1 in createdCurveSegments)
                {
                    foreach (Connector connector1 in curveSegment1.MEPCurveInstance.ConnectorManager.Connectors)
                    {
                        if (GetConnectedConnector(connector1) != null)
                            continue;

                        XYZ connector1Origin = connector1.Origin;

                        foreach (CreatedCurveSegment curveSegment2 in createdCurveSegments)
                        {
                            // A curve is never paired with its own other end.
                            if (curveSegment1.MEPCurveInstance.Id == curveSegment2.MEPCurveInstance.Id)
                                continue;

                            foreach (Connector connector2 in curveSegment2.MEPCurveInstance.ConnectorManager.Connectors)
                            {
                                if (GetConnectedConnector(connector2) != null)
                                    continue;
                                if ((connector1Origin - connector2.Origin).GetLength() < 0.1)
                                {
                                    LineSegment connector2Vector = new LineSegment(connector2.Origin, connector2.Origin + connector2.CoordinateSystem.BasisZ);
                                    XYZ connector2OriginClosest;
                                    connector2Vector.ClosestLinePointTo(connector1Origin, out connector2OriginClosest);
                                    XYZ closestDistVec = connector2OriginClosest - connector1Origin;
                                    XYZ c2Dist = connector2OriginClosest - connector2.Origin;
                                    if (Geom.IsZero(closestDistVec.GetLength()) && c2Dist.GetLength() < 0.06)
                                    {
                                        // The second curve end is stretched onto the projected
                                        // point so the two origins coincide before ConnectTo.
                                        connector2.Origin = connector2OriginClosest;
                                        connector2.ConnectTo(connector1);
                                    }
                                }
                            }
                        }
                    }
                }

                // Family connectors are tested against every open curve end without the 0.1 origin
                // pre-check; only the on-line test and the 0.06 projection distance apply.
                foreach (FamilyInstance familyInstance1 in createdFamilyInstances)
                {
                    if (familyInstance1.MEPModel == null || familyInstance1.MEPModel.ConnectorManager.Connectors == null)
                        continue;
                    foreach (Connector connector1 in familyInstance1.MEPModel.ConnectorManager.Connectors)
                    {
                        if (GetConnectedConnector(connector1) != null)
                            continue;

                        XYZ connector1Origin = connector1.Origin;
                        foreach (CreatedCurveSegment curveSegment2 in createdCurveSegments)
                        {
                            foreach (Connector connector2 in curveSegment2.MEPCurveInstance.ConnectorManager.Connectors)
                            {
                                if (GetConnectedConnector(connector2) != null)
                                    continue;

                                LineSegment connector2Vector =
                                  new LineSegment(connector2.Origin, connector2.Origin + connector2.CoordinateSystem.BasisZ);
                                XYZ connector2OriginClosest;
                                connector2Vector.ClosestLinePointTo(connector1Origin, out connector2OriginClosest);
                                XYZ closestDistVec = connector2OriginClosest - connector1Origin;
                                XYZ c2Dist = connector2OriginClosest - connector2.Origin;
                                if (Geom.IsZero(closestDistVec.GetLength()) && c2Dist.GetLength() < 0.06)
                                {
                                    connector2.Origin = connector2OriginClosest;
                                    connector2.ConnectTo(connector1);
                                }
                            }
                        }
                    }
                }

                // Same test as the previous sweep with the projection distance widened to 1.0,
                // reaching family connectors that sit farther from a curve end.
                foreach (FamilyInstance familyInstance1 in createdFamilyInstances)
                {
                    if (familyInstance1.MEPModel == null || familyInstance1.MEPModel.ConnectorManager.Connectors == null)
                        continue;
                    foreach (Connector connector1 in familyInstance1.MEPModel.ConnectorManager.Connectors)
                    {
                        if (GetConnectedConnector(connector1) != null)
                            continue;

                        XYZ connector1Origin = connector1.Origin;
                        foreach (CreatedCurveSegment curveSegment2 in createdCurveSegments)
                        {
                            foreach (Connector connector2 in curveSegment2.MEPCurveInstance.ConnectorManager.Connectors)
                            {
                                if (GetConnectedConnector(connector2) != null)
                                    continue;
                                LineSegment connector2Vector = new LineSegment(connector2.Origin, connector2.Origin + connector2.CoordinateSystem.BasisZ);
                                XYZ connector2OriginClosest;
                                connector2Vector.ClosestLinePointTo(connector1Origin, out connector2OriginClosest);
                                XYZ closestDistVec = connector2OriginClosest - connector1Origin;
                                XYZ c2Dist = connector2OriginClosest - connector2.Origin;
                                if (Geom.IsZero(closestDistVec.GetLength()) && c2Dist.GetLength() < 1.0)
                                {
                                    connector2.Origin = connector2OriginClosest;
                                    connector2.ConnectTo(connector1);
                                }
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                ImportCmd.Reports.AddError(false, "Exception occurs in import:\n" + ex.Message);
            }
        }

        

        /// <summary>
        /// Opens and reads the whole binary file right away, then registers the tag table. Every
        /// XmlTags lookup in this class depends on InitTagArray having run.
        /// </summary>
        public RIFReader(string fileName)
        {
            this.bXMLReader = new bXMLWrapper(fileName, (int)XmlTags.NO_OF_TAGS);
            this.bXMLReader.bXMLFile_ReadBinary();
            bXmlUtils.InitTagArray(this.bXMLReader);
        }

        /// <summary>
        /// Creates ducts, pipes, flex curves and cable trays for every unhandled object that
        /// matches a curve mapping entry by name and has exactly two connectors. Returns false as
        /// soon as the user cancels, otherwise true after a final regeneration.
        /// </summary>
        public bool ReadMEPCurveItems(System.IntPtr objects_xml)
        {
            int manyObjects = this.bXMLReader.ChildCount(objects_xml);

            for (int i = 0; i < manyObjects; i++)
            {
                System.IntPtr object_xml = this.bXMLReader.GetChildByIndex(objects_xml, i);
                this.bXMLReader.Lock(object_xml);
                string guid = this.bXMLReader.GetTextAttribute(object_xml, (int)XmlTags.SLX_GUID);
                ImportCmd.Reports.AddError(guid != null, "Invalid GUID");
                if (!this.handledItems.ContainsKey(guid))
                {
                    System.IntPtr idName_xml = this.bXMLReader.GetChildByTag(object_xml, (int)XmlTags.SLX_NAME);
                    string idName = this.bXMLReader.GetTextData(idName_xml);
                    // The first child of the services node gives the service name, which goes to
                    // the service-system mapping whether or not the curve could be created.
                    System.IntPtr services_xml = this.bXMLReader.GetChildByTag(object_xml, (int)XmlTags.SLX_SERVICES);
                    System.IntPtr service_xml = this.bXMLReader.GetChildByIndex(services_xml, 0);
                    string serviceName = this.bXMLReader.GetTextData(service_xml);

                    // Each object is tried against the mapping entries in order; a successful
                    // creation breaks out, while a failed one continues with the next entry.
                    foreach (ImpItem impItem in this.ImpFamilyItemMapping)
                    {
                        if (progressForm.Canceled == true)
                            return false;

                        // Only entries bound to a family and marked with the curve type name are
                        // candidates here; family entries belong to ReadFamilyItems.
                        if (string.IsNullOrEmpty(impItem.Family) || impItem.FamilySymbolName != Constants.MEPCurveType)
                            continue;

                        List<ImpConnector> impConnectors;
                        // Connectors are read again for each candidate entry. Connector 0 and
                        // connector 1 supply the two end points, so an object with any other count
                        // is not turned into a curve.
                        this.ReadConnectors(object_xml, out impConnectors);

                        if (impItem.Name != idName || impConnectors.Count != 2)
                            continue;

                        ImportCmd.Reports.Add(impItem);
                        this.progressForm.progressBar.PerformStep();
                        System.Windows.Forms.Application.DoEvents();

                        XYZ c1xyz = impConnectors[0].Origin;
                        XYZ c2xyz = impConnectors[1].Origin;
                        // Each attempt runs in its own sub-transaction so a failed creation can be
                        // rolled back without touching earlier objects.
                        SubTransaction t1 = new SubTransaction(ImportCmd.ActiveDocument);
                        try
                        {
                            t1.Start();

                            bool isFlexCurve = false;
                            MEPCurve curveCreated = null;

                            try
                            {
                                MEPCurveType curveType;
                                // RevitUtils.lookForMepCurveType resolves the mapping entry to a
                                // curve type; when it finds none, curveCreated stays null and the
                                // attempt is rolled back below.
                                if (RevitUtils.lookForMepCurveType(impItem, out curveType))
                                {
                                    if (curveType is DuctType)
                                    {
                                        // A null system type id lets the duct be created without a
                                        // system; systems are assigned later by
                                        // CheckMEPSystemCandidates.
                                        curveCreated = Duct.Create(
                                          ImportCmd.ActiveDocument,
                                          /* systemTypeId */ null,
                                          curveType.Id,
                                          curveType.LevelId,
                                          c1xyz,
                                          c2xyz);
                                    }
                                    else if (curveType is FlexDuctType)
                                    {
                                        // Flex ducts are built by CreateFlexCurve, which runs its
                                        // own nested sub-transaction and falls back to stubs when
                                        // the spline points are unusable.
                                        curveCreated = CreateFlexCurve(
                                          object_xml,
                                          impItem,
                                          (FlexDuctType)curveType,
                                          impConnectors);
                                        isFlexCurve = true;
                                    }
                                    else if (curveType is PipeType)
                                    {
                                        curveCreated = Pipe.Create(
                                          ImportCmd.ActiveDocument,
                                          /* systemTypeId */ null,
                                          curveType.Id,
                                          curveType.LevelId,
                                          c1xyz,
                                          c2xyz);
                                    }
                                    else if (curveType is FlexPipeType)
                                    {
                                        curveCreated = CreateFlexCurve(
                                          object_xml,
                                          impItem,
                                          (FlexPipeType)curveType,
                                          impConnectors);
                                        isFlexCurve = true;
                                    }
                                    else if (curveType is Autodesk.Revit.DB.Electrical.CableTrayType)
                                    {
                                        // Cable trays are created straight between the two
                                        // origins; checkAndRotateCableTray then corrects the width
                                        // direction of vertical trays and returns their ids.
                                        curveCreated = Autodesk.Revit.DB.Electrical.CableTray.Create(
                                          ImportCmd.ActiveDocument,
                                          curveType.Id,
                                          c1xyz,
                                          c2xyz,
                                          ElementId.InvalidElementId);

                                        ElementId cableTrayId = this.checkAndRotateCableTray((Autodesk.Revit.DB.Electrical.CableTray)curveCreated, impConnectors);
                                        if (cableTrayId != null)
                                        {
                                            if (this.lstCableTrayCheck == null)
                                            {
                                                this.lstCableTrayCheck = new List<ElementId>();
                                            }
                                            this.lstCableTrayCheck.Add(cableTrayId);
                                        }
                                    }
                                    else
                                    {
                                        ImportCmd.Reports.AddError(false, impItem, "Unknown MEPCurveType");
                                    }
                                }
                            }
                            catch (Exception ex)
                            {
                                ImportCmd.Reports.AddError(false, impItem,
                                  string.Format("MEPCurve creation failed, exception: {0}", ex.Message));
                                curveCreated = null;
                            }
                            finally
                            {
                                // Runs even when creation failed, so curveCreated may be null
                                // here. Every object therefore still reaches the service-system
                                // mapping with its service name.
                                ImportCmd.ImpServiceSystem.addElementToFinalMapping(curveCreated, serviceName);
                            }

                            // The rollback removes everything created for this attempt, and the
                            // loop moves on to the next mapping entry.
                            if (curveCreated == null)
                            {
                                ImportCmd.Reports.AddError(curveCreated != null, impItem, "MEPCurve creation failed");
                                t1.RollBack();
                                continue;
                            }

                            // When the created connector facing along file connector 0 has its X
                            // axis not parallel to the file width vector, the section is turned a
                            // quarter relative to the file, so width and height are exchanged.
                            // Example: file width along (0,0,1) while the created X runs along
                            // (0,1,0) gives swap = true, and the width parameter receives the file
                            // height.
                            bool swap = false;
                            foreach (Connector connector in curveCreated.ConnectorManager.Connectors)
                            {
                                if (connector.CoordinateSystem.BasisZ.IsCodirectionalTo(impConnectors[0].OutVec))
                                {
                                    swap = !connector.CoordinateSystem.BasisX.IsParallel(impConnectors[0].WidthVec);
                                    break;
                                }
                            }
                            this.setCurveConnectorParameter(curveCreated, impItem, impConnectors[0], swap);

                            try
                            {
                                // Revit may place a curve end away from the requested point. The
                                // shift needed is measured from the nearer of the two file end
                                // points.
                                XYZ moveVector = XYZ.Zero;
                                foreach (Connector connector in curveCreated.ConnectorManager.Connectors)
                                {
                                    // For flex curves the shift is recomputed for every connector
                                    // and used only for the dictionary key; the element itself is
                                    // not moved.
                                    if (isFlexCurve)
                                    {
                                        if (c1xyz.DistanceTo(connector.Origin) < c2xyz.DistanceTo(connector.Origin))
                                        {
                                            moveVector = c1xyz - connector.Origin;
                                        }
                                        else
                                        {
                                            moveVector = c2xyz - connector.Origin;
                                        }
                                    }
                                    else if (moveVector.GetLength() == 0 && !connector.Origin.IsAlmostEqualTo(c1xyz) && !connector.Origin.IsAlmostEqualTo(c2xyz))
                                    {
                                        if (c1xyz.DistanceTo(connector.Origin) < c2xyz.DistanceTo(connector.Origin))
                                        {
                                            moveVector = c1xyz - connector.Origin;
                                        }
                                        else
                                        {
                                            moveVector = c2xyz - connector.Origin;
                                        }
                                    }

                                    // Connectors are registered under their corrected position; a
                                    // position already taken keeps its first owner.
                                    XYZ newOrigin = connector.Origin + moveVector;
                                    if (this.connectorDictionary.ContainsKey(newOrigin))
                                    {
                                        CreatedConnector foundConnector = this.connectorDictionary[newOrigin];
                                    }
                                    else
                                    {
                                        this.connectorDictionary.Add(newOrigin, new CreatedConnector(connector, CreatedConnector.ModelType.MEPCurve));
                                    }
                                }
                                // A rigid curve is moved once by the shift, bringing both its ends
                                // onto the file positions.
                                if (!isFlexCurve && moveVector.GetLength() > 0)
                                {
                                    ElementTransformUtils.MoveElement(
                                      ImportCmd.ActiveDocument,
                                      curveCreated.Id,
                                      moveVector);
                                }
                            }
                            catch (Exception compEx)
                            {
                                ImportCmd.Reports.AddError(false, "Something is wrong with the connectors: " + compEx.Message);
                            }

                            // The segment is stored with the file end points rather than the
                            // created connector positions.
                            this.createdCurveSegments.Add(new CreatedCurveSegment(curveCreated, c1xyz, c2xyz));

                            // Registering the GUID marks the object done for the later passes and
                            // for the neighbour step; break leaves the mapping loop.
                            HandledItem handledItem = new HandledItem();
                            this.handledItems.Add(guid, handledItem);
                            handledItem.Id = curveCreated.Id;
                            handledItem.Connectors = impConnectors;
                            t1.Commit();
                            break;
                        }
                        catch (Exception)
                        {
                            continue;
                        }
                        finally
                        {
                            t1.Dispose();
                        }
                    }
                }
                this.bXMLReader.Unlock(object_xml, false);
            }
            ImportCmd.ActiveDocument.Regenerate();
            return true;
        }

        /// <summary>
        /// Places family instances for unhandled objects. The flags choose the pass: (false,false)
        /// keeps only instances that are not mechanical fittings, (true,false) keeps mechanical
        /// fittings except take-offs and caps, (true,true) keeps all mechanical fittings. Each
        /// instance is placed at the model origin, sized from the file, then rebuilt or aligned
        /// into place and registered. Returns false when the user cancels, otherwise true.
        /// </summary>
        public bool ReadFamilyItems(System.IntPtr objects_xml, bool includeFittings, bool includeTakeOffsAndCaps)
        {
            // Made on the first call and kept, so the candidates of all three passes that ReadItems
            // runs reach CheckMEPSystemCandidates.
            this.impSystemCandidates = this.impSystemCandidates ?? new List<ImpSystemCandidate>();

            int manyObjects = this.bXMLReader.ChildCount(objects_xml);
            for (int i = 0; i < manyObjects; i++)
            {
                System.IntPtr object_xml = this.bXMLReader.GetChildByIndex(objects_xml, i);
                this.bXMLReader.Lock(object_xml);
                string guid = this.bXMLReader.GetTextAttribute(object_xml, (int)XmlTags.SLX_GUID);
                if (!this.handledItems.ContainsKey(guid))
                {
                    System.IntPtr idName_xml = this.bXMLReader.GetChildByTag(object_xml, (int)XmlTags.SLX_NAME);
                    string idName = this.bXMLReader.GetTextData(idName_xml);
                    System.IntPtr services_xml = this.bXMLReader.GetChildByTag(object_xml, (int)XmlTags.SLX_SERVICES);
                    System.IntPtr service_xml = this.bXMLReader.GetChildByIndex(services_xml, 0);
                    string serviceName = this.bXMLReader.GetTextData(service_xml);
                    // Origin and file matrix stay null when the object has no matrix node.
                    XYZ origin = null;
                    Transform impTransform = null;
                    System.IntPtr transform_xml = this.bXMLReader.GetChildByTag(object_xml, (int)XmlTags.SLX_MATRIX);
                    if (transform_xml != IntPtr.Zero)
                    {
                        impTransform = GetXmlMatrixData(transform_xml);
                        origin = impTransform.Origin;
                    }

                    // read level for imported item
                    string imp_level_name = "Level 2";
                    System.IntPtr level_xml = this.bXMLReader.GetChildByTag(object_xml, (int)XmlTags.SLX_SECTION);
                    if (level_xml != IntPtr.Zero)
                    {
                        imp_level_name = this.bXMLReader.GetTextData(this.bXMLReader.GetChildByTag(level_xml, (int)XmlTags.SLX_NAME));
                    }

                    // A break ends the work on this object (placed, skipped or failed for good),
                    // while continue and the exception handler try the next mapping entry.
                    foreach (ImpItem item in this.ImpFamilyItemMapping)
                    {
                        if (progressForm.Canceled == true)
                            return false;

                        // Entries without a family and curve entries are left to ReadMappings'
                        // other consumers; only the entry with the object's name is used.
                        if (string.IsNullOrEmpty(item.Family))
                            continue;
                        if (item.FamilySymbolName == Constants.MEPCurveType)
                            continue;
                        if (item.Name != idName)
                            continue;

                        // GetFamilySymbol already reports the missing symbol, so the object is
                        // simply abandoned.
                        Autodesk.Revit.DB.FamilySymbol familySymbol = this.GetFamilySymbol(item);
                        if (familySymbol == null)
                        {
                            break;
                        }

                        List<ImpConnector> impConnectors;
                        this.ReadConnectors(object_xml, out impConnectors);
                        // Placement and alignment depend on file connectors, so an object without
                        // any is reported and skipped.
                        if (impConnectors.Count == 0)
                        {
                            ImportCmd.Reports.AddWarning(false, item, 
                                "Import doesn't support parts without any connector, this Family is ignored.");
                            break;
                        }

                        HostObject hostObject = null;
                        Face hostFace = null;
                        try
                        {
                            // For hosted families the host is searched with the frame of file
                            // connector 0: its out vector as the face normal and its width and
                            // height vectors as the other axes.
                            if (RevitUtils.elementNeedsHostObject(familySymbol))
                            {
                                XYZ hostZVec = impConnectors[0].OutVec;
                                XYZ hostXVec = impConnectors[0].WidthVec;
                                XYZ hostYVec = impConnectors[0].HeightVec;
                                HostFaceType hostFaceType = item.HostFaceType;
                                // Without a host face type, families whose category name is,
                                // ignoring case, "air terminals" are searched on ceilings with the
                                // world axes; any other hosted family is skipped.
                                if (hostFaceType == HostFaceType.None)
                                {
                                  if (familySymbol.Category.Name.ToLower().Equals("air terminals"))
                                  {
                                    ImportCmd.Reports.AddWarning(false, "Host face type not defined, host type is searched for ceilings '(0 0 1).");
                                    hostZVec = new XYZ(0.0, 0.0, 1.0);
                                    hostXVec = new XYZ(1.0, 0.0, 0.0);
                                    hostYVec = new XYZ(0.0, 1.0, 0.0);
                                    hostFaceType = HostFaceType.Ceiling;
                                  }
                                  else
                                  {
                                    ImportCmd.Reports.AddWarning(false, "Host face type not defined, family instance not inserted.");
                                    break;
                                  }
                                }

                                hostObject = RevitUtils.lookForHostObject(out hostFace
                                  , hostFaceType
                                  , impConnectors[0].Origin
                                  , hostZVec
                                  , hostXVec
                                  , hostYVec) as HostObject;
                                // A hosted family without a host is not placed at all.
                                if (hostObject == null)
                                {
                                    ImportCmd.Reports.AddWarning(false, "Hosting object not found, family instance not inserted.");
                                    break;
                                }
                            }
                        }
                        catch (Exception ex)
                        {
                            ImportCmd.Reports.AddError(false, "Hosting object lookup throw an exception: " + ex.Message);
                        }

                        SubTransaction t1 = new SubTransaction(ImportCmd.ActiveDocument);
                        try
                        {
                            t1.Start();
                          
                            FamilyInstance familyInstanceCreated = null;
                            string errorMessage = "Family creation failed";
                            try
                            {
                                // Hosted instances go straight onto the face at the file origin
                                // with the file width as reference direction; unhosted ones are
                                // placed at the model origin and moved later by alignment.
                                if (hostObject != null && hostFace != null)
                                    familyInstanceCreated = ImportCmd.CreationDocument.NewFamilyInstance(hostFace,
                                      origin, impConnectors[0].WidthVec, familySymbol);
                                else
                                {
                                    Level lvlToPlace = RevitUtils.lookupForLevel(imp_level_name);
                                    if (lvlToPlace != null)
                                    {
                                        familyInstanceCreated = ImportCmd.CreationDocument.NewFamilyInstance(
                                          XYZ.Zero, familySymbol, lvlToPlace, Autodesk.Revit.DB.Structure.StructuralType.NonStructural);
                                    }
                                    else
                                    {
                                        familyInstanceCreated = ImportCmd.CreationDocument.NewFamilyInstance(
                                          XYZ.Zero, familySymbol, Autodesk.Revit.DB.Structure.StructuralType.NonStructural);
                                    }
                                }
                            }
                            catch (Exception ex)
                            {
                                errorMessage += ": ";
                                errorMessage += ex.Message;
                            }

                            if (familyInstanceCreated == null)
                            {
                                t1.RollBack();
                                ImportCmd.Reports.AddError(false, item, errorMessage);
                                break;
                            }

                            // The first connector decides the domain; an instance without
                            // connectors, or outside HVAC, piping and cable tray, is removed
                            // again.
                            Connector connector = RevitUtils.getFirstConnector(familyInstanceCreated.MEPModel.ConnectorManager);
                            bool isCableTray = false;
                            PartType fittingPartType = PartType.Undefined;
                            if (connector == null || (connector.Domain != Domain.DomainHvac && connector.Domain != Domain.DomainPiping && connector.Domain != Domain.DomainCableTrayConduit))
                            {
                                this.progressForm.progressBar.PerformStep();
                                System.Windows.Forms.Application.DoEvents();
                                t1.RollBack();
                                ImportCmd.Reports.AddWarning(false, item, "Only HVAC, Piping & Electrical are supported, this family is ignored.");
                                break;
                            }
                            // Cable tray fittings are recognised by domain and get their part type
                            // from RevitUtils.getCableTrayPartType, since they are not handled as
                            // mechanical fittings here.
                            if (connector.Domain == Domain.DomainCableTrayConduit)
                            {
                                isCableTray = true;
                                fittingPartType = RevitUtils.getCableTrayPartType(familyInstanceCreated);
                            }

                            bool isMechanicalFitting = false;
                            MechanicalFitting mechanicalFitting = 
                              familyInstanceCreated.MEPModel as Autodesk.Revit.DB.Mechanical.MechanicalFitting;

                            // These three checks implement the pass filter from the flags. Rolling
                            // back removes the trial instance, so the object is left for the pass
                            // that accepts it.
                            if (!includeFittings && mechanicalFitting != null)
                            {
                                t1.RollBack();
                                break;
                            }
                            if (includeFittings && mechanicalFitting == null)
                            {
                                t1.RollBack();
                                break;
                            }
                            if (!includeTakeOffsAndCaps && mechanicalFitting != null && RevitUtils.IsTakeOffOrCap(mechanicalFitting.PartType))
                            {
                                t1.RollBack();
                                break;
                            }
                            // Caps pass the filter like other fittings but are then handled as
                            // plain families, so they are aligned by AlignFamily and can join
                            // system candidates.
                            if (mechanicalFitting != null && mechanicalFitting != null && mechanicalFitting.PartType == PartType.Cap)
                                mechanicalFitting = null;

                            ImportCmd.Reports.Add(item);

                            // Sizes are applied before alignment; the commit and regeneration let
                            // connector positions reflect the new sizes before the same
                            // sub-transaction is restarted.
                            this.ReadParameters(object_xml, familyInstanceCreated, item);

                            t1.Commit();

                            ImportCmd.ActiveDocument.Regenerate();

                            t1.Start();

                            XYZ correctConnectorLocation0 = null;
                            XYZ correctConnectorOutDir0 = null;
                            XYZ correctConnectorWidthDir0 = null;
                            XYZ correctConnectorLocation1 = null;
                            XYZ correctConnectorOutDir1 = null;
                            List<ElementId> tempCurvesIds = null;
                            bool useFirstCreatedFamilyInstance = true;
                            // The connector set of the placed instance is captured here, so
                            // InsertFitting can compare its size with the number of stubs it
                            // creates.
                            ConnectorSet connectors = familyInstanceCreated.MEPModel.ConnectorManager.Connectors;

                            bool isFitting = false;
                            if (mechanicalFitting != null)
                            {
                                isFitting = true;
                                fittingPartType = mechanicalFitting.PartType;
                            }
                            if (isFitting || isCableTray)
                            {
                                try
                                {
                                    // Elbows, and all offset fittings, are oriented in place by
                                    // TransformInstance instead of being rebuilt through
                                    // NewElbowFitting. The placed instance is kept
                                    // (useFirstCreatedFamilyInstance = true) and treated as a
                                    // mechanical fitting, so AlignFamily is not called for it.
                                    if (useNewFamilyInstanceForElbows && fittingPartType == PartType.Elbow)
                                    {
                                        // TransformInstance orients the instance in place, so no
                                        // stubs or replacement are made for it.
                                        TransformInstance transformInstance = new TransformInstance(familyInstanceCreated, item, impConnectors);
                                        transformInstance.alignElbow();
                                        useFirstCreatedFamilyInstance = true;
                                        isMechanicalFitting = true;
                                    }
                                    else if (isFitting && PartType.Offset == fittingPartType)
                                    {
                                      TransformInstance transformInstance = new TransformInstance(familyInstanceCreated, item, impConnectors);
                                      transformInstance.alignOffset();
                                      useFirstCreatedFamilyInstance = true;
                                      isMechanicalFitting = true;
                                    }
                                    else
                                    {
                                        isMechanicalFitting = this.InsertFitting(
                                          ref familyInstanceCreated,
                                          ref useFirstCreatedFamilyInstance,
                                          ref correctConnectorLocation0,
                                          ref correctConnectorOutDir0,
                                          ref correctConnectorWidthDir0,
                                          ref correctConnectorLocation1,
                                          ref correctConnectorOutDir1,
                                          ref tempCurvesIds,
                                          t1,
                                          object_xml,
                                          item,
                                          impConnectors,
                                          connectors);
                                        // The replacement built by InsertFitting is a new element,
                                        // so the file parameters are applied to it again.
                                        ReadParameters(object_xml, familyInstanceCreated, item);
                                    }
                                }
                                catch (Exception ex)
                                {
                                    // On an exception the placed instance is kept and later
                                    // aligned by AlignFamily.
                                    ImportCmd.Reports.Add(false, item,
                                      string.Format("Fitting creation failed, using NewFamilyInstance instead: {0}", ex.Message));
                                    useFirstCreatedFamilyInstance = true;
                                }
                                
                                // InsertFitting neither replaced nor kept the instance (for
                                // example an unknown part type), so the object is dropped.
                                if (isMechanicalFitting == false && useFirstCreatedFamilyInstance == false)
                                {
                                    t1.RollBack();
                                    break;
                                }
                            }

                            this.progressForm.progressBar.PerformStep();
                            System.Windows.Forms.Application.DoEvents();
                            // A warning is added when a mechanical fitting ends up as the placed
                            // instance rather than a fitting created by the API or aligned by
                            // TransformInstance.
                            ImportCmd.Reports.AddWarning((mechanicalFitting == null) || isMechanicalFitting, item, "Use the NewFamilyInstance() instead of New...Fitting() instance");

                            // Commit and regenerate so the new fitting's connectors are current
                            // before the stubs are handled.
                            t1.Commit();
                            ImportCmd.ActiveDocument.Regenerate();
                            t1.Start();

                            // Stub curves exist only after InsertFitting took its non-take-off
                            // branch. The fitting is disconnected from them first, then the stubs
                            // are deleted, leaving its connectors open for auto-join and neighbour
                            // connection.
                            if (tempCurvesIds != null)
                            {
                                foreach (Connector tc in familyInstanceCreated.MEPModel.ConnectorManager.Connectors)
                                {
                                    Connector tc2 = this.GetConnectedConnector(tc);
                                    if (tc2 != null)
                                    {
                                        tc2.DisconnectFrom(tc);
                                    }
                                }
                                // Sample-duct mode keeps the stubs, registers the object under the
                                // fitting's id and then deletes the fitting itself.
                                if (this.create_ADN_sample_ducts)
                                {
                                    HandledItem handledItem = new HandledItem();
                                    handledItem.Id = familyInstanceCreated.Id;
                                    handledItem.Connectors = impConnectors;
                                    this.handledItems.Add(guid, handledItem);
                                    ImportCmd.ActiveDocument.Delete(familyInstanceCreated.Id);
                                    t1.Commit();
                                    break;
                                }

                                ImportCmd.ActiveDocument.Delete(tempCurvesIds);
                            }

                            // Rebuilt fittings are corrected by AlignFitting from the file
                            // connector frames; instances aligned by TransformInstance need
                            // nothing more; all others go through AlignFamily.
                            if (isMechanicalFitting == true)
                            {
                                if (useFirstCreatedFamilyInstance == false)
                                {
                                    this.AlignFitting(familyInstanceCreated,
                                    correctConnectorLocation0, correctConnectorOutDir0, correctConnectorWidthDir0,
                                    correctConnectorLocation1, correctConnectorOutDir1);
                                }
                            }
                            else
                            {
                                AlignFamily(familyInstanceCreated, hostObject, item, impTransform, impConnectors);
                            }
                            this.createdFamilyInstances.Add(familyInstanceCreated);

                            HandledItem handledItem2 = new HandledItem();
                            handledItem2.Id = familyInstanceCreated.Id;
                            handledItem2.Connectors = impConnectors;
                            // From here the GUID is marked handled, so later passes and the
                            // unhandled-object report skip it.
                            handledItems.Add(guid, handledItem2);

                            connectors = familyInstanceCreated.MEPModel.ConnectorManager.Connectors;
                            
                            // Every connector of the final instance is registered by position; a
                            // position already taken by an earlier element keeps its first owner.
                            foreach (Connector connector2 in connectors)
                            {
                                if (!this.connectorDictionary.ContainsKey(connector2.Origin))
                                {
                                    this.connectorDictionary.Add(connector2.Origin,
                                        new CreatedConnector(connector2, isMechanicalFitting
                                        ? CreatedConnector.ModelType.FittingFamilyInstance
                                        : CreatedConnector.ModelType.SimpleFamilyInstance));
                                }

                                // A one-unit line along the connector's Z axis is used to find the
                                // file connector lying on it with the same out direction.
                                LineSegment connectorDirLine = new LineSegment(connector2.Origin, connector2.CoordinateSystem.BasisZ, 1.0);

                                ImpConnector foundImpConnector = null;
                                try
                                {
                                    foreach (ImpConnector tmpImpConnector in impConnectors)
                                    {
                                        if (connectorDirLine.IsOnLine(tmpImpConnector.Origin) && connector2.CoordinateSystem.BasisZ.IsCodirectionalTo(tmpImpConnector.OutVec))
                                        {
                                            foundImpConnector = tmpImpConnector;
                                            break;
                                        }
                                    }
                                }
                                catch (Exception exf)
                                {
                                    ImportCmd.Reports.AddError(false, "Exception finding the already imported connectors: " + exf.Message);
                                }

                                // Only non-fittings with a file service name join system
                                // candidates, and only in the HVAC and piping domains.
                                if (isFitting == false
                                  && foundImpConnector != null
                                  && foundImpConnector.MEPSystemName != null)
                                {
                                    if (connector2.Domain == Domain.DomainHvac
                                      || connector2.Domain == Domain.DomainPiping)
                                    {
                                        try
                                        {
                                            ImpSystemCandidate systemCandidate = null;
                                            foreach (ImpSystemCandidate impSystemCandidate in this.impSystemCandidates)
                                            {
                                                // A candidate matches on domain, name (ignoring
                                                // case) and the duct or pipe system type of the
                                                // connector; without a match a new candidate is
                                                // started from this connector.
                                                if (impSystemCandidate.Domain == connector2.Domain && impSystemCandidate.Name.Equals(foundImpConnector.MEPSystemName, StringComparison.OrdinalIgnoreCase))
                                                {
                                                    if ((impSystemCandidate.Domain == Domain.DomainHvac && impSystemCandidate.DuctSystemType == connector2.DuctSystemType)
                                                      || (impSystemCandidate.Domain == Domain.DomainPiping && impSystemCandidate.PipeSystemType == connector2.PipeSystemType))
                                                    {
                                                        systemCandidate = impSystemCandidate;
                                                        break;
                                                    }
                                                }
                                            }
                                            if (systemCandidate == null)
                                            {
                                                systemCandidate = new ImpSystemCandidate(foundImpConnector.MEPSystemName, connector2);
                                                this.impSystemCandidates.Add(systemCandidate);
                                            }
                                            systemCandidate.AddConnector(connector2);
                                        }
                                        catch (Exception exs)
                                        {
                                            ImportCmd.Reports.AddError(false, "Exception collecting MEP system candidates: " + exs.Message);
                                        }
                                    }
                                }
                            }

                            // The object is complete; break leaves the mapping loop.
                            t1.Commit();
                            break;
                        }
                        catch (Exception)
                        {
                            continue;
                        }
                        finally
                        {
                            t1.Dispose();
                        }
                    }
                }
                this.bXMLReader.Unlock(object_xml, false);
            }

            return true;
        }

        /// <summary>
        /// Creates transitions for unhandled objects through NewTransitionFitting between
        /// neighbouring connectors. A temporary instance at the model origin shows the part type;
        /// only transitions continue. Each end reuses a connector already registered at that file
        /// position or gets a stub curve. Returns false when the user cancels, otherwise true.
        /// </summary>
        public bool ReadTransitionItemsAgain(System.IntPtr objects_xml)
        {
            int manyObjects = this.bXMLReader.ChildCount(objects_xml);
            for (int i = 0; i < manyObjects; i++)
            {
                System.IntPtr object_xml = this.bXMLReader.GetChildByIndex(objects_xml, i);
                this.bXMLReader.Lock(object_xml);
                string guid = this.bXMLReader.GetTextAttribute(object_xml, (int)XmlTags.SLX_GUID);
                if (!this.handledItems.ContainsKey(guid))
                {
                    System.IntPtr idName_xml = this.bXMLReader.GetChildByTag(object_xml, (int)XmlTags.SLX_NAME);
                    string idName = this.bXMLReader.GetTextData(idName_xml);
                    System.IntPtr transform_xml = this.bXMLReader.GetChildByTag(object_xml, (int)XmlTags.SLX_MATRIX);
                    if (transform_xml != IntPtr.Zero)
                    {
                        GetXmlMatrixData(transform_xml);
                    }

                    foreach (ImpItem item in this.ImpFamilyItemMapping)
                    {
                        if (progressForm.Canceled == true)
                            return false;

                        if (string.IsNullOrEmpty(item.Family))
                            continue;
                        if (item.FamilySymbolName == Constants.MEPCurveType || item.Name != idName)
                            continue;

                        Autodesk.Revit.DB.FamilySymbol familySymbol = this.GetFamilySymbol(item);
                        if (familySymbol == null)
                        {
                            break;
                        }

                        List<ImpConnector> impConnectors;
                        this.ReadConnectors(object_xml, out impConnectors);

                        SubTransaction t1 = new SubTransaction(ImportCmd.ActiveDocument);
                        t1.Start();
                        // The temporary instance is only used to read the part type and the
                        // connector domain; it is deleted once the transition exists.
                        FamilyInstance familyInstanceTemp = ImportCmd.CreationDocument.NewFamilyInstance(
                          XYZ.Zero, familySymbol, Autodesk.Revit.DB.Structure.StructuralType.NonStructural);
                        if (familyInstanceTemp == null)
                        {
                            t1.RollBack();
                            ImportCmd.Reports.AddError(false, item, "Family creation failed");
                        }
                        else
                        {
                            FamilyInstance transition = null;

                            Autodesk.Revit.DB.Mechanical.MechanicalFitting mechanicalFitting =
                              familyInstanceTemp.MEPModel as Autodesk.Revit.DB.Mechanical.MechanicalFitting;
                            if (mechanicalFitting != null)
                            {
                                // Other part types are rolled back and the next mapping entry is
                                // tried.
                                if (mechanicalFitting.PartType != PartType.Transition)
                                {
                                    t1.RollBack();
                                    continue;
                                }

                                ImportCmd.Reports.Add(item);

                                List<ElementId> tmpMEPitems = new List<ElementId>();
                                List<CreatedConnector> tmpConnectors = new List<CreatedConnector>();
                                // An exact position match in the connector dictionary reuses the
                                // neighbour; otherwise CreateMEPCurve adds a stub, unshifted and
                                // without the width check, at the file connector.
                                foreach (ImpConnector impConnector in impConnectors)
                                {
                                    if (this.connectorDictionary.ContainsKey(impConnector.Origin))
                                    {
                                        tmpConnectors.Add(this.connectorDictionary[impConnector.Origin]);
                                    }
                                    else
                                    {
                                        Connector theOtherOne;
                                        MEPCurve curveCreated = this.CreateMEPCurve(
                                          item,
                                          impConnector,
                                          mechanicalFitting.ConnectorManager.Connectors,
                                          false,
                                          false,
                                          out theOtherOne);
                                        if (curveCreated != null)
                                        {
                                            tmpMEPitems.Add(curveCreated.Id);
                                            tmpConnectors.Add(new CreatedConnector(theOtherOne, CreatedConnector.ModelType.MEPCurve));
                                        }
                                    }
                                }
                                // A transition needs exactly two ends, and a curve connector must
                                // come first, so the pair is ordered by which side is a curve.
                                if (tmpConnectors.Count == 2)
                                {
                                    if (tmpConnectors[0].Type == CreatedConnector.ModelType.MEPCurve)
                                    {
                                        transition = ImportCmd.CreationDocument.NewTransitionFitting(
                                          tmpConnectors[0].RequireConnector(), tmpConnectors[1].RequireConnector());
                                    }
                                    else if (tmpConnectors[1].Type == CreatedConnector.ModelType.MEPCurve)
                                    {
                                        transition = ImportCmd.CreationDocument.NewTransitionFitting(
                                          tmpConnectors[1].RequireConnector(), tmpConnectors[0].RequireConnector());
                                    }
                                    else
                                    {
                                        ImportCmd.Reports.AddError(false, item, "Transition was not inserted.");
                                    }
                                }
                                // The stubs are deleted right after the attempt, whether or not
                                // the transition was created.
                                ImportCmd.ActiveDocument.Delete(tmpMEPitems);
                            }

                            // Without a transition everything done for this attempt is rolled back
                            // and the next mapping entry is tried.
                            if (transition == null)
                            {
                                t1.RollBack();
                            }
                            else
                            {
                                this.progressForm.progressBar.PerformStep();
                                System.Windows.Forms.Application.DoEvents();

                                this.ReadParameters(object_xml, transition, item);

                                ImportCmd.ActiveDocument.Delete(familyInstanceTemp.Id);

                                HandledItem handledItem = new HandledItem();
                                handledItem.Id = transition.Id;
                                handledItem.Connectors = impConnectors;
                                // The transition's id is registered under the object's GUID and
                                // the mapping loop ends.
                                this.handledItems.Add(guid, handledItem);
                                t1.Commit();
                                break;
                            }
                        }
                    }
                }
                this.bXMLReader.Unlock(object_xml, false);
            }

            return true;
        }
        /// <summary>
        /// Runs the whole import: resets per-run state, shows the progress form, runs the four
        /// creation passes with a regeneration after each, then reports unhandled objects and joins
        /// and groups the results. Exceptions are reported, the form is always closed, and the
        /// method returns true in every case.
        /// </summary>
        public bool ReadItems()
        {
            progressForm = new ProgressForm();

            this.handledItems = new Dictionary<string, HandledItem>();
            // Keys are compared through XyzComparer, so connector positions from different
            // elements can be found by value.
            this.connectorDictionary = new Dictionary<XYZ, CreatedConnector>(new XyzComparer());
            this.createdCurveSegments = new List<CreatedCurveSegment>();
            this.createdFamilyInstances = new List<FamilyInstance>();
            try
            {
                System.IntPtr rootEl_xml = this.bXMLReader.RootElement();

                if (rootEl_xml != System.IntPtr.Zero)
                {
                    this.bXMLReader.Lock(rootEl_xml);
                    System.IntPtr objects_xml = this.bXMLReader.GetChildByTag(rootEl_xml, (int)XmlTags.SLX_OBJECTS);
                    if (objects_xml != System.IntPtr.Zero)
                    {
                        this.bXMLReader.Lock(objects_xml);

                        // The maximum comes from ReadMappings; without that call it is zero.
                        progressForm.progressBar.Maximum = this.manyImpObjs;
                        // The form is owned by the Revit main window when its handle is known.
                        progressForm.Show(Application.Revit_hWnd == IntPtr.Zero ? null : new WindowHandle(Application.Revit_hWnd));

                        // Each pass runs only while not cancelled. The order matters: equipment
                        // and fittings first, curves next, so take-offs and caps in the last pass
                        // can attach to existing curves.
                        if (!progressForm.Canceled)
                        {
                            ImportCmd.Reports.AddNewItem("Equipment:");
                            this.ReadFamilyItems(objects_xml, false, false);
                            ImportCmd.ActiveDocument.Regenerate();
                        }
                        if (!progressForm.Canceled)
                        {
                            ImportCmd.Reports.AddNewItem("Fittings (no taps and caps):");
                            this.ReadFamilyItems(objects_xml, true, false);
                            ImportCmd.ActiveDocument.Regenerate();
                        }
                        if (!progressForm.Canceled)
                        {
                            ImportCmd.Reports.AddNewItem("MEPCurves:");
                            this.ReadMEPCurveItems(objects_xml);
                            ImportCmd.ActiveDocument.Regenerate();
                        }
                        if (!progressForm.Canceled)
                        {
                            ImportCmd.Reports.AddNewItem("Taps and caps:");
                            this.ReadFamilyItems(objects_xml, true, true);
                            ImportCmd.ActiveDocument.Regenerate();
                        }

                        if (!this.create_ADN_sample_ducts)
                        {
                            this.CheckUnhandledElems(objects_xml);
                        }

                        this.bXMLReader.Unlock(objects_xml, false);
                    }

                    this.bXMLReader.Unlock(rootEl_xml, false);

                    // Auto-join first, then the file's connection references, then system
                    // creation, which needs the connections made by the first two steps.
                    if (!this.create_ADN_sample_ducts)
                    {
                        //the aurodesk AutoJoin does not allow the connection of two open connectors
                        //if one connector is too near to the opposite connector (depends on the diameter of the open connectors)
                        ImportCmd.ActiveDocument.AutoJoinElements();
                        this.checkImportedNeighbours();
                        this.CheckMEPSystemCandidates();
                    }
                }
            }
            catch (Exception ex)
            {
                ImportCmd.Reports.AddError(false, "Exception occurs in import:\n" + ex.Message);
            }
            finally
            {
                progressForm.Close();
            }

            return true;
        }

        /// <summary>
        /// Resets insulation and lining to zero, applies the file insulation ("Outside") or lining
        /// ("Inside") scaled to feet, then reloads the object's dimension values into impItem and
        /// sets every mapped Revit parameter from them. Errors are reported; the method always
        /// returns true.
        /// </summary>
        public bool ReadParameters(IntPtr object_xml, Element element, ImpItem impItem)
        {
            try
            {
                Parameter param = element.LookupParameter(Constants.ParameterInsulationThickness);
                if (param != null && !param.IsReadOnly)
                {
                    param.Set(0.0);
                }
                param = element.LookupParameter(Constants.ParameterLiningThickness);
                if (param != null && !param.IsReadOnly)
                {
                    param.Set(0.0);
                }

                System.IntPtr insulation_xml = this.bXMLReader.GetChildByTag(object_xml, (int)XmlTags.SLX_INSULATION);
                if (insulation_xml != System.IntPtr.Zero)
                {
                    string type = string.Empty;
                    double value = 0.0;
                    System.IntPtr type_xml = this.bXMLReader.GetChildByTag(insulation_xml, (int)XmlTags.SLX_TYPE);
                    if (type_xml != System.IntPtr.Zero)
                    {
                        type = this.bXMLReader.GetTextData(type_xml);
                    }
                    System.IntPtr thick_xml = this.bXMLReader.GetChildByTag(insulation_xml, (int)XmlTags.SLX_GAUGE);
                    if (thick_xml != System.IntPtr.Zero)
                    {
                        value = this.bXMLReader.GetRealData(thick_xml);
                    }
                    // The gauge is converted with the drawing factor f; a gauge of 2 becomes 2·f
                    // feet. A type other than the two names sets nothing.
                    value *= ImportCmd.DrawingFeetFactor;
                    if (type.Equals("Outside")) RevitUtils.SetInsulationThickness(element, value);
                    else if (type.Equals("Inside")) RevitUtils.SetLiningThickness(element, value);
                }

                // The names-only list built by ReadMappings is replaced by this object's names and
                // values, which SetParameter's formulas read.
                impItem.ItemDimensions.Clear();
                System.IntPtr dimensions_xml = this.bXMLReader.GetChildByTag(object_xml, (int)XmlTags.SLX_PROPERTIES);
                if (dimensions_xml != System.IntPtr.Zero)
                {
                    this.bXMLReader.Lock(dimensions_xml);
                    int manyDims = this.bXMLReader.ChildCount(dimensions_xml);
                    for (int i = 0; i < manyDims; i++)
                    {
                        System.IntPtr dim_xml = this.bXMLReader.GetChildByIndex(dimensions_xml, i);
                        this.bXMLReader.Lock(dim_xml);
                        string dimName = this.bXMLReader.GetTextAttribute(dim_xml, (int)XmlTags.SLX_NAME);
                        double dimValue = this.bXMLReader.GetRealData(dim_xml);
                        impItem.ItemDimensions.Add(new ImpDimension(dimName, dimValue));
                        this.bXMLReader.Unlock(dim_xml, false);
                    }
                    this.bXMLReader.Unlock(dimensions_xml, false);

                    // Only mappings pointing to a real file dimension are applied, always with
                    // unit conversion enabled.
                    List<MappingDimension> dimsFound = this.MappingFamilyDictionary.DimensionMappings(impItem.Name);
                    foreach (MappingDimension item in dimsFound)
                    {
                        if (item.ImpDimName != null && !item.ImpDimName.Equals(ImpDimension.NotApplicable))
                        {
                            this.SetParameter(element, impItem, item, true);
                        }
                    }
                }
            }
            catch (Exception exc)
            {
                ImportCmd.Reports.AddError(false, "Exception ReadParameters: " + exc.Message);
            }

            return true;
        }

        /// <summary>
        /// Turns each connector node into an ImpConnector. Positions are scaled to feet; direction
        /// vectors are kept as read. Connector and connection indices that are missing or
        /// unparsable become -1 or no connection. Always returns true.
        /// </summary>
        public bool ReadConnectors(System.IntPtr object_xml, out List<ImpConnector> impConnectors)
        {
            System.IntPtr connectors_xml = this.bXMLReader.GetChildByTag(object_xml, (int)XmlTags.SLX_CONNECTORS);
            int manyCons = this.bXMLReader.ChildCount(connectors_xml);
            impConnectors = new List<ImpConnector>(manyCons);
            for (int i = 0; i < manyCons; i++)
            {
                System.IntPtr connector_xml = this.bXMLReader.GetChildByIndex(connectors_xml, i);

                ImpConnector impConnector = new ImpConnector();

                impConnector.Index = -1;
                string strIndex = this.bXMLReader.GetTextAttribute(connector_xml, (int)XmlTags.SLX_INDEX);
                // A missing index stays -1; TryParse writes 0 on failure, so a bad index is set
                // back to -1.
                if (!string.IsNullOrEmpty(strIndex) && !int.TryParse(strIndex, out impConnector.Index))
                {
                    impConnector.Index = -1;
                }

                System.IntPtr org_xml = this.bXMLReader.GetChildByTag(connector_xml, (int)XmlTags.SLX_ORIGIN);
                impConnector.Origin = this.GetXmlPointData(org_xml);
                impConnector.Origin = impConnector.Origin.Multiply(ImportCmd.DrawingFeetFactor);

                System.IntPtr porg_xml = this.bXMLReader.GetChildByTag(connector_xml, (int)XmlTags.SLX_PORIGIN);
                if (porg_xml != System.IntPtr.Zero)
                {
                    impConnector.POrigin = this.GetXmlPointData(porg_xml);
                    impConnector.POrigin = impConnector.POrigin.Multiply(ImportCmd.DrawingFeetFactor);
                }

                System.IntPtr normfl_xml = this.bXMLReader.GetChildByTag(connector_xml, (int)XmlTags.SLX_NORM);
                impConnector.OutVec = this.GetXmlPointData(normfl_xml);

                System.IntPtr normfu_xml = this.bXMLReader.GetChildByTag(connector_xml, (int)XmlTags.SLX_RIGHT);
                impConnector.WidthVec = this.GetXmlPointData(normfu_xml);
                // The height axis is out × width. Example: out (0,0,1) and width (1,0,0) give
                // height (0,1,0).
                impConnector.HeightVec = impConnector.OutVec.CrossProduct(impConnector.WidthVec);

                System.IntPtr width_xml = this.bXMLReader.GetChildByTag(connector_xml, (int)XmlTags.SLX_WIDTH);
                // Width and height are scaled to feet like the positions.
                impConnector.Width = this.bXMLReader.GetRealData(width_xml) * ImportCmd.DrawingFeetFactor;
                System.IntPtr height_xml = this.bXMLReader.GetChildByTag(connector_xml, (int)XmlTags.SLX_HEIGHT);
                impConnector.Height = this.bXMLReader.GetRealData(height_xml) * ImportCmd.DrawingFeetFactor;

                System.IntPtr profile_xml = this.bXMLReader.GetChildByTag(connector_xml, (int)XmlTags.SLX_SHAPE);
                string shape = this.bXMLReader.GetTextData(profile_xml);
                impConnector.Shape = RevitUtils.GetShape(shape);
                // The shape is read first from the node's text and then from its shape attribute;
                // if both are unknown the problem is reported and the shape stays invalid.
                if (impConnector.Shape == ConnectorProfileType.Invalid)
                {
                    shape = this.bXMLReader.GetTextAttribute(profile_xml, (int)XmlTags.SLX_SHAPE);
                    impConnector.Shape = RevitUtils.GetShape(shape);
                    if (impConnector.Shape == ConnectorProfileType.Invalid)
                    {
                        ImportCmd.Reports.Add(false, "Unknown profile type (shape).");
                    }
                }
                System.IntPtr sys_xml = this.bXMLReader.GetChildByTag(connector_xml, (int)XmlTags.SLX_SERVICE);
                if (sys_xml != System.IntPtr.Zero)
                {
                    impConnector.MEPSystemName = this.bXMLReader.GetTextData(sys_xml);
                }

                System.IntPtr conn_xml = this.bXMLReader.GetChildByTag(connector_xml, (int)XmlTags.SLX_CONNECTION);
                if (conn_xml != System.IntPtr.Zero)
                {
                    string guidOfConnectedElement = this.bXMLReader.GetTextAttribute(conn_xml, (int)XmlTags.SLX_GUID);
                    if (!string.IsNullOrEmpty(guidOfConnectedElement))
                    {
                        int connectorIndexOfConnectedElement = -1;
                        string strIndex2 = this.bXMLReader.GetTextAttribute(conn_xml, (int)XmlTags.SLX_INDEX);
                        // A connection is recorded only when both the GUID and a numeric index are
                        // present; otherwise the connector counts as unconnected in the file.
                        if (!string.IsNullOrEmpty(strIndex2) && int.TryParse(strIndex2, out connectorIndexOfConnectedElement))
                        {
                            impConnector.Connection = new ImpConnectorConnection();
                            impConnector.Connection.Guid = guidOfConnectedElement;
                            impConnector.Connection.Index = connectorIndexOfConnectedElement;
                        }
                    }
                }

                impConnectors.Add(impConnector);
            }

            return true;
        }
        /// <summary>
        /// Fills the passed cache field through RevitUtils.lookForMEPCurveFamily on first use and
        /// returns it; later calls ignore the shape and return the cached type.
        /// </summary>
        private DuctType fDuctGetType(ref DuctType x, Autodesk.Revit.DB.ConnectorProfileType shape)
        {
            if (x == null)
            {
                x = RevitUtils.lookForMEPCurveFamily(typeof(DuctType), shape) as DuctType;
            }
            return x;
        }

        private FlexDuctType fFlexDuctGetType(ref FlexDuctType x, Autodesk.Revit.DB.ConnectorProfileType shape)
        {
            if (x == null)
            {
                x = RevitUtils.lookForMEPCurveFamily(typeof(FlexDuctType), shape) as FlexDuctType;
            }
            return x;
        }

        private PipeType fPipeGetType(ref PipeType x, Autodesk.Revit.DB.ConnectorProfileType shape)
        {
            if (x == null)
            {
                x = RevitUtils.lookForMEPCurveFamily(typeof(PipeType), shape) as PipeType;
            }
            return x;
        }

        private FlexPipeType fFlexPipeGetType(ref FlexPipeType x, Autodesk.Revit.DB.ConnectorProfileType shape)
        {
            if (x == null)
            {
                x = RevitUtils.lookForMEPCurveFamily(typeof(FlexPipeType), shape) as FlexPipeType;
            }
            return x;
        }

        /// <summary>
        /// Picks the cache by shape: rigid ducts keep rectangular, oval and round (default, also
        /// for any other shape) apart, while flex ducts share one cache for rectangular and oval
        /// and one for the rest.
        /// </summary>
        public MEPCurveType GetDuctCurveType(Autodesk.Revit.DB.ConnectorProfileType shape, bool isFlex)
        {
            if (!isFlex)
            {
                switch (shape)
                {
                    case Autodesk.Revit.DB.ConnectorProfileType.Rectangular: return fDuctGetType(ref this.ductTypeRect, shape);
                    case Autodesk.Revit.DB.ConnectorProfileType.Oval: return fDuctGetType(ref this.ductTypeOval, shape);
                    default: return fDuctGetType(ref this.ductTypeRound, shape);
                }
            }
            else
            {
                switch (shape)
                {
                    case Autodesk.Revit.DB.ConnectorProfileType.Rectangular:
                    case Autodesk.Revit.DB.ConnectorProfileType.Oval: return fFlexDuctGetType(ref this.flexDuctTypeRect, shape);
                    default: return fFlexDuctGetType(ref this.flexDuctTypeRound, shape);
                }
            }
        }

        /// <summary>
        /// Pipes use one cache per kind; the shape passed along only matters for the first lookup.
        /// </summary>
        public MEPCurveType GetPipeCurveType(bool isFlex)
        {
            if (!isFlex)
            {
                return fPipeGetType(ref this.pipeType, Autodesk.Revit.DB.ConnectorProfileType.Rectangular);
            }
            else
            {
                return fFlexPipeGetType(ref this.flexPipeType, Autodesk.Revit.DB.ConnectorProfileType.Round);
            }
        }

        /// <summary>
        /// Reorders connectors for tee and cross creation: the first pair at different positions
        /// with opposite Z axes becomes elements 0 and 1, followed by all others. Example: run ends
        /// facing (1,0,0) and (-1,0,0) plus a branch facing (0,1,0) give [run, run, branch].
        /// Without such a pair the list is left unchanged and false is returned.
        /// </summary>
        public bool SortCreatedConnectorsForTeeCreation(ref List<CreatedConnector> createdConnectors)
        {
            List<CreatedConnector> tmpCreatedConnectors = null;
            foreach (CreatedConnector tmpCreCon1 in createdConnectors)
            {
                XYZ tmpCreCon1BasisZInverted = tmpCreCon1.Connector.CoordinateSystem.BasisZ;
                tmpCreCon1BasisZInverted = tmpCreCon1BasisZInverted.Negate();
                foreach (CreatedConnector tmpCreCon2 in createdConnectors)
                {
                    if (!tmpCreCon1.Connector.Origin.IsAlmostEqualTo(tmpCreCon2.Connector.Origin)
                      && tmpCreCon1BasisZInverted.IsCodirectionalTo(tmpCreCon2.Connector.CoordinateSystem.BasisZ))
                    {
                        tmpCreatedConnectors = new List<CreatedConnector>();
                        tmpCreatedConnectors.Add(tmpCreCon1);
                        tmpCreatedConnectors.Add(tmpCreCon2);
                        break;
                    }
                }
                if (tmpCreatedConnectors != null)
                {
                    break;
                }
            }
            if (tmpCreatedConnectors != null)
            {
                // Connectors at either run position are left out of the rest, so each position
                // appears once.
                foreach (CreatedConnector creCon in createdConnectors)
                {
                    if (!creCon.Connector.Origin.IsAlmostEqualTo(tmpCreatedConnectors[0].Connector.Origin)
                        && !creCon.Connector.Origin.IsAlmostEqualTo(tmpCreatedConnectors[1].Connector.Origin))
                    {
                        tmpCreatedConnectors.Add(creCon);
                    }
                }

                createdConnectors = tmpCreatedConnectors;
            }

            return tmpCreatedConnectors != null;
        }

        /// <summary>
        /// Corrects a fitting rebuilt by InsertFitting, using the first one or two file connector
        /// frames it returned. The family connector facing along the first file direction gives the
        /// reference point and X axis; one facing along the second gives the second location.
        /// Take-offs may be turned half around, transitions are moved and may be turned, elbows are
        /// moved; other part types stay as placed. Exceptions are reported; the result is always
        /// true.
        /// </summary>
        public bool AlignFitting(
          FamilyInstance familyInstance,
          XYZ correctConnectorLocation0,
          XYZ correctConnectorOutDir0,
          XYZ correctConnectorWidthDir0,
          XYZ correctConnectorLocation1,
          XYZ correctConnectorOutDir1)
        {
            try
            {
                ElementSet elementSet = new ElementSet();
                elementSet.Insert(familyInstance);
                if (correctConnectorOutDir0 != null && correctConnectorLocation0 != null)
                {
                    XYZ fittingLocation0 = null;
                    XYZ fittingLocation1 = null;
                    XYZ fittingOutDir0 = null;
                    foreach (Connector connector in familyInstance.MEPModel.ConnectorManager.Connectors)
                    {
                        Transform connectorCoordSystem = connector.CoordinateSystem;
                        if (correctConnectorOutDir0.IsCodirectionalTo(connectorCoordSystem.BasisZ))
                        {
                            fittingLocation0 = connector.Origin;
                            fittingOutDir0 = connectorCoordSystem.BasisX;
                        }
                        else if (correctConnectorOutDir1 != null && correctConnectorOutDir1.IsCodirectionalTo(connectorCoordSystem.BasisZ))
                        {
                            fittingLocation1 = connector.Origin;
                        }
                    }
                    if (fittingLocation0 != null)
                    {
                        // Shift that would put the fitting's connector 0 onto file connector 0.
                        XYZ c1Diff0 = correctConnectorLocation0 - fittingLocation0;
                        MechanicalFitting mechanicalFitting = familyInstance.MEPModel as MechanicalFitting;
                        if (mechanicalFitting != null)
                        {
                            if (RevitUtils.IsTakeOff(mechanicalFitting.PartType))
                            {
                                // rotate the mechanical item:
                                if (!fittingOutDir0.IsCodirectionalTo(correctConnectorWidthDir0) && !fittingOutDir0.IsCodirectionalTo(correctConnectorWidthDir0))
                                {
                                    Autodesk.Revit.DB.Line axis = Autodesk.Revit.DB.Line.CreateUnbound(
                                      correctConnectorLocation0, correctConnectorOutDir0);
                                    ElementTransformUtils.RotateElement(ImportCmd.ActiveDocument, familyInstance.Id, axis, Math.PI); // different 180 degrees!
                                }
                            }
                            else if (mechanicalFitting.PartType == PartType.Transition)
                            {
                                // Transitions are moved by the full shift first, and the
                                // regeneration updates their geometry before the direction check.
                                if (!Geom.IsZero(c1Diff0.GetLength()))
                                {
                                    ElementTransformUtils.MoveElement(ImportCmd.ActiveDocument, familyInstance.Id, c1Diff0);
                                    ImportCmd.ActiveDocument.Regenerate();
                                }

                                XYZ fittingLocation0New = fittingLocation0 + c1Diff0;
                                // check the direction:
                                if (correctConnectorLocation1 != null && correctConnectorOutDir1 != null)
                                {
                                    // In plan (Z dropped), compares the direction from the moved
                                    // connector 0 toward the file connector-1 line with the
                                    // direction toward the fitting's own connector-1 line; when
                                    // both are non-zero and disagree, the transition is mirrored
                                    // and is turned half around connector 0's out axis.
                                    XYZ fittingLocation1New = fittingLocation1 + c1Diff0;
                                    LineSegment toCorrectDir = new LineSegment(correctConnectorLocation1, correctConnectorLocation1 + correctConnectorOutDir1);
                                    XYZ fittingLocation1NewClosest = null;
                                    toCorrectDir.ClosestLinePointTo(fittingLocation0New, out fittingLocation1NewClosest);
                                    XYZ flG = fittingLocation1NewClosest - fittingLocation0New;
                                    XYZ flGd = new XYZ(flG.X, flG.Y, 0.0);

                                    LineSegment toActDir = new LineSegment(fittingLocation1New, fittingLocation1New + correctConnectorOutDir1);
                                    XYZ fittingLocation0NewClosest = null;
                                    toActDir.ClosestLinePointTo(fittingLocation0New, out fittingLocation0NewClosest);
                                    XYZ flA = fittingLocation0NewClosest - fittingLocation0New;
                                    XYZ flAd = new XYZ(flA.X, flA.Y, 0.0);

                                    // check if direction is wrong
                                    if (!Geom.IsZero(flAd.GetLength()) && !Geom.IsZero(flGd.GetLength()) && !flAd.IsCodirectionalTo(flGd))
                                    {
                                        Autodesk.Revit.DB.Line axis = Autodesk.Revit.DB.Line.CreateUnbound(
                                          fittingLocation0New, correctConnectorOutDir0
                                          );
                                        ElementTransformUtils.RotateElement(ImportCmd.ActiveDocument, familyInstance.Id, axis, Math.PI); // different 180 degrees!
                                    }
                                }
                            }
                            else if (mechanicalFitting.PartType == PartType.Elbow)
                            {
                                // Elbows also get the offset that brings connector 1, after the
                                // shift, onto the file connector-1 out line. Example: file
                                // connector 1 at (5,0,0) facing (1,0,0) and shifted fitting
                                // connector 1 at (4.8,0.1,0): the closest point is (4.8,0,0), so
                                // (0,-0.1,0) is added.
                                if (correctConnectorLocation1 != null && correctConnectorOutDir1 != null)
                                {
                                    XYZ fittingLocation1New = fittingLocation1 + c1Diff0;
                                    LineSegment toCorrectDir = new LineSegment(correctConnectorLocation1, correctConnectorLocation1 + correctConnectorOutDir1);

                                    XYZ fittingLocation1NewClosest = null;
                                    toCorrectDir.ClosestLinePointTo(fittingLocation1New, out fittingLocation1NewClosest);
                                    XYZ diffVec = fittingLocation1NewClosest - fittingLocation1New;
                                    
                                    c1Diff0 = c1Diff0 + diffVec;
                                }

                                // The combined shift is applied in one move.
                                if (!Geom.IsZero(c1Diff0.GetLength()))
                                {
                                    ElementTransformUtils.MoveElement(ImportCmd.ActiveDocument, familyInstance.Id, c1Diff0);
                                }
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                ImportCmd.Reports.AddError(false, "Exception finding the correct offset: " + ex.Message);
            }

            return true;
        }

        /// <summary>
        /// Rebuilds a placed fitting through the API's fitting calls. Take-offs go through
        /// CreateTakeOff; other fittings get one stub curve per file connector, and the matching
        /// New...Fitting call runs with the stub connectors. Returns true, with the original
        /// deleted, when a replacement was created. Otherwise the original is kept when the stub
        /// count does not match, or dropped when the caller sees false and
        /// useFirstCreatedFamilyInstance still false.
        /// </summary>
        public bool InsertFitting(
          ref FamilyInstance familyInstance,
          ref bool useFirstCreatedFamilyInstance,
          ref XYZ correctConnectorLocation0,
          ref XYZ correctConnectorOutDir0,
          ref XYZ correctConnectorWidthDir0,
          ref XYZ correctConnectorLocation1,
          ref XYZ correctConnectorOutDir1,
          ref List<ElementId> tempCurvesIds,
          SubTransaction subTransaction,
          System.IntPtr object_xml,
          ImpItem impItem,
          List<ImpConnector> impConnectors,
          ConnectorSet connectors)
        {
            // Starts as neither replaced nor kept; the branches below decide, and the caller drops
            // the object if both stay false.
            useFirstCreatedFamilyInstance = false;
            bool alignFamilyAndExitWithTrue = false;

            correctConnectorLocation0 = null;
            correctConnectorOutDir0 = null;
            correctConnectorWidthDir0 = null;
            correctConnectorLocation1 = null;
            correctConnectorOutDir1 = null;

            // Mechanical fittings report their part type directly; anything else, such as a cable
            // tray fitting, goes through RevitUtils.getCableTrayPartType.
            PartType partType = PartType.Undefined;
            ConnectorManager connectorManager = null;
            Autodesk.Revit.DB.Mechanical.MechanicalFitting mechanicalFitting = familyInstance.MEPModel as Autodesk.Revit.DB.Mechanical.MechanicalFitting;
            if (mechanicalFitting == null)
            {
                partType = RevitUtils.getCableTrayPartType(familyInstance);
            }
            else
            {
                partType = mechanicalFitting.PartType;
            }
            // The placed instance's id is kept because familyInstance is overwritten by the
            // replacement.
            ElementId deleteFamilyInstanceId = familyInstance.Id;
            // Stubs for elbows and transitions start shifted by Constants.MoveAwayVector from the
            // file connector.
            bool moveAway = partType == PartType.Elbow || partType == PartType.Transition;
            // Take-offs record the first two file connector frames for AlignFitting and are
            // rebuilt by CreateTakeOff from the object's connectors; a null result means no
            // replacement.
            if (RevitUtils.IsTakeOff(partType))
            {
                foreach (ImpConnector impC in impConnectors)
                {
                    if (correctConnectorLocation0 == null)
                    {
                        correctConnectorLocation0 = impC.Origin;
                        correctConnectorOutDir0 = impC.OutVec;
                        correctConnectorWidthDir0 = impC.WidthVec;
                    }
                    else if (correctConnectorLocation1 == null)
                    {
                        correctConnectorLocation1 = impC.Origin;
                        correctConnectorOutDir1 = impC.OutVec;
                    }
                }

                familyInstance = this.CreateTakeOff(object_xml, impItem, connectors);
                alignFamilyAndExitWithTrue = familyInstance != null;
            }
            else // fitting
            {
                // Stub ids are returned through tempCurvesIds so the caller can disconnect and
                // delete them after the fitting exists.
                tempCurvesIds = new List<ElementId>();

                List<CreatedConnector> createdConnectors = new List<CreatedConnector>();
                // One stub per file connector; the first two also give the frames for
                // AlignFitting. A failed stub is skipped, which makes the count check below fail.
                foreach (ImpConnector impC in impConnectors)
                {
                    if (correctConnectorLocation0 == null)
                    {
                        correctConnectorLocation0 = impC.Origin;
                        correctConnectorOutDir0 = impC.OutVec;
                        correctConnectorWidthDir0 = impC.WidthVec;
                    }
                    else if (correctConnectorLocation1 == null)
                    {
                        correctConnectorLocation1 = impC.Origin;
                        correctConnectorOutDir1 = impC.OutVec;
                    }
                    Connector newCon1;
                    MEPCurve curveCreated = null;
                    if (mechanicalFitting == null)
                    {
                        //if there is no mechanical model, it is an other fitting type, like cable tray fitting.
                        connectorManager = familyInstance.MEPModel.ConnectorManager;
                        // For cable trays the part type name is passed so CreateMEPCurve can
                        // choose between its ladder and channel tray types.
                        curveCreated = this.CreateMEPCurve(impItem, impC, connectorManager.Connectors, moveAway, true, out newCon1, partType.ToString());
                    }
                    else
                    {
                      connectorManager = mechanicalFitting.ConnectorManager;
                      curveCreated = this.CreateMEPCurve(impItem, impC, connectorManager.Connectors, moveAway, true, out newCon1);
                    }

                    if (curveCreated != null)
                    { 
                        if (tempCurvesIds == null)
                        {
                            tempCurvesIds = new List<ElementId>();
                        }
                        tempCurvesIds.Add(curveCreated.Id);
                        createdConnectors.Add(new CreatedConnector(newCon1, CreatedConnector.ModelType.MEPCurve));
                    }
                }

                // Replacement needs one stub for every connector of the placed instance. Example:
                // a tee with three connectors needs three stubs.
                if (createdConnectors.Count == connectors.Size)
                {
                    // Before each New...Fitting call the placed symbol is handed, with a stub
                    // connector, to RevitUtils.setFamilySymbolInMEPCurve.
                    if (partType == PartType.Elbow || partType == PartType.SpaceElbow || partType == PartType.Bend)
                    {
                        RevitUtils.setFamilySymbolInMEPCurve(createdConnectors[0].RequireConnector(), familyInstance.Symbol, partType);
                        XYZ fittingNormal = null;
                        if (mechanicalFitting != null)
                        {
                            fittingNormal = RevitUtils.fittingNormal(mechanicalFitting);
                        }
                        else
                        {
                            fittingNormal = RevitUtils.fittingNormal(familyInstance);
                        }

                        // Stub order follows the bend plane. Example: file outs (1,0,0) and
                        // (0,1,0) give normal (0,0,1); if the fitting normal also points that way,
                        // stubs 0,1 are used, otherwise 1,0.
                        XYZ othersNormal = impConnectors[0].OutVec.CrossProduct(impConnectors[1].OutVec);
                        if (fittingNormal.IsCodirectionalTo(othersNormal))
                        {
                            familyInstance = ImportCmd.CreationDocument.NewElbowFitting(
                              createdConnectors[0].RequireConnector(), createdConnectors[1].RequireConnector());
                        }
                        else
                        {
                            familyInstance = ImportCmd.CreationDocument.NewElbowFitting(
                              createdConnectors[1].RequireConnector(), createdConnectors[0].RequireConnector());
                        }
                        alignFamilyAndExitWithTrue = true;
                    }
                    else if (partType == PartType.Union
                        || partType == PartType.UnionAngled
                        || partType == PartType.UnionOffset)
                    {
                        RevitUtils.setFamilySymbolInMEPCurve(createdConnectors[0].RequireConnector(), familyInstance.Symbol, partType);
                        familyInstance = ImportCmd.CreationDocument.NewUnionFitting(
                          createdConnectors[0].RequireConnector(), createdConnectors[1].RequireConnector());
                        alignFamilyAndExitWithTrue = true;
                    }
                    else if (partType == PartType.Transition
                        || partType == PartType.TransitionFabWeld
                        || partType == PartType.TransitionMetalSeam)
                    {
                        PartType correctPartType = partType;
                        // Stubs of different shapes switch the part type to RoundTransition for
                        // the symbol lookup.
                        if (createdConnectors[0].Connector.Shape != createdConnectors[1].Connector.Shape)
                        {
                            correctPartType = PartType.RoundTransition;
                        }
                        RevitUtils.setFamilySymbolInMEPCurve(createdConnectors[0].RequireConnector(), familyInstance.Symbol, correctPartType);
                        familyInstance = ImportCmd.CreationDocument.NewTransitionFitting(
                          createdConnectors[0].RequireConnector(), createdConnectors[1].RequireConnector());
                        alignFamilyAndExitWithTrue = true;
                        useFirstCreatedFamilyInstance = false;
                    }
                    else if (partType == PartType.Tee || partType == PartType.LateralTee
                      || partType == PartType.TapInlineBranch || partType == PartType.TapSideBranch)
                    {
                        RevitUtils.setFamilySymbolInMEPCurve(createdConnectors[0].RequireConnector(), familyInstance.Symbol, partType);
                        // NewTeeFitting and NewCrossFitting take the run connectors first, so the
                        // stubs are sorted into that order.
                        this.SortCreatedConnectorsForTeeCreation(ref createdConnectors);
                        familyInstance = ImportCmd.CreationDocument.NewTeeFitting(
                          createdConnectors[0].RequireConnector(),
                          createdConnectors[1].RequireConnector(),
                          createdConnectors[2].RequireConnector());
                        alignFamilyAndExitWithTrue = true;
                    }
                    else if (partType == PartType.Cross || partType == PartType.LateralCross
                      || partType == PartType.CrossShape || partType == PartType.CrossSideBranch)
                    {
                        RevitUtils.setFamilySymbolInMEPCurve(createdConnectors[0].RequireConnector(), familyInstance.Symbol, partType);
                        this.SortCreatedConnectorsForTeeCreation(ref createdConnectors);
                        familyInstance = ImportCmd.CreationDocument.NewCrossFitting(
                          createdConnectors[0].RequireConnector(),
                          createdConnectors[1].RequireConnector(),
                          createdConnectors[2].RequireConnector(),
                          createdConnectors[3].RequireConnector());
                        alignFamilyAndExitWithTrue = true;
                    }
                    else
                    {
                        // An unknown part type replaces nothing and keeps nothing, so the caller
                        // drops the object.
                        ImportCmd.Reports.Add(false, impItem, string.Format("Part type '{0}' was not found.", partType));
                    }
                }
                else if (partType == PartType.Transition)
                {
                    // A plain transition whose stub count differs from its connector count is
                    // still built from the first two stubs.
                    RevitUtils.setFamilySymbolInMEPCurve(createdConnectors[0].RequireConnector(), familyInstance.Symbol, partType);
                    familyInstance = ImportCmd.CreationDocument.NewTransitionFitting(
                      createdConnectors[0].RequireConnector(), createdConnectors[1].RequireConnector());
                    alignFamilyAndExitWithTrue = true;
                }
                else
                {
                    // Any other count mismatch keeps the placed instance.
                    useFirstCreatedFamilyInstance = true;
                }
            }

            // The original is deleted only when a replacement was made.
            if (alignFamilyAndExitWithTrue)
            {
                ImportCmd.ActiveDocument.Delete(deleteFamilyInstanceId);
            }

            return alignFamilyAndExitWithTrue;
        }

        /// <summary>
        /// Adds at most one new pair of family connector and file connector per call, skipping
        /// those already paired, and returns whether it added one. File origins and out vectors are
        /// taken into the object's local frame with the inverse matrix and compared, as unit-length
        /// lines, with the connectors of the instance still placed at the model origin;
        /// LineSegment.IsSimilar decides the match.
        /// </summary>
        private bool lookForMatchingConnector(
          FamilyInstance familyInstance,
          List<Connector> connectors,
          Transform impTransformInverse,
          List<ImpConnector> impConnectors,
          ref Dictionary<Connector, ImpConnector> alignConnectors)
        {
            Transform actTransform = Transform.Identity;
            XYZ actHandOrientation = familyInstance.HandOrientation;

            if (impConnectors != null && connectors != null)
            {
                foreach (ImpConnector impConnector in impConnectors)
                {
                    if (alignConnectors.Values.Contains(impConnector) == true)
                        continue;

                    LineSegment impLineSeg = new LineSegment(
                          impTransformInverse.OfPoint(impConnector.Origin),
                          impTransformInverse.OfVector(impConnector.OutVec),
                          1.0);

                    foreach (Connector connector in connectors)
                    {
                        if (alignConnectors.Keys.Contains(connector) == true)
                            continue;

                        LineSegment connectorLineSeg =
                          new LineSegment(
                            connector.Origin,
                            connector.CoordinateSystem.BasisZ,
                            1.0);
                        if (connectorLineSeg.IsSimilar(impLineSeg))
                        {
                            alignConnectors.Add(connector, impConnector);
                            return true;
                        }
                    }
                }
            }

            return false;
        }

        /// <summary>
        /// Turns the instance about the file Z axis through the given connector until its hand
        /// orientation matches the file X axis, using the angle Geom.AngleFromTo measures about
        /// that axis. Example: hand (1,0,0), file X (0,1,0), Z (0,0,1) gives a quarter turn.
        /// </summary>
        private void alignToFamilyHandOrientation(FamilyInstance familyInstance, Connector connector, Transform impTransform)
        {
            double angle = Geom.AngleFromTo(familyInstance.HandOrientation, impTransform.BasisX, impTransform.BasisZ);
            if (!Geom.IsZero(angle))
            {
                Autodesk.Revit.DB.Line axis = Autodesk.Revit.DB.Line.CreateUnbound(
                    connector.Origin, impTransform.BasisZ);
                ElementTransformUtils.RotateElement(ImportCmd.ActiveDocument,
                    familyInstance.Id, axis, angle);
                ImportCmd.ActiveDocument.Regenerate();
            }
        }

        /// <summary>
        /// Rotates so the connector's Z axis points along the file out vector. An exact reversal is
        /// a half turn about the connector's Y axis, or about the world vertical when hosted;
        /// otherwise Geom.AngleFromTo supplies both the angle and the rotation axis through its out
        /// parameter.
        /// </summary>
        private void alignToConnectorOutDir(FamilyInstance familyInstance, HostObject hostObject, ImpConnector impConnector, Connector connector)
        {
            XYZ connectorDirZ = connector.CoordinateSystem.BasisZ;
            if (connectorDirZ.IsCodirectionalTo(impConnector.OutVec))
                return;

            XYZ connectorDirY = connector.CoordinateSystem.BasisY;
            double angle = connectorDirZ.IsParallel(impConnector.OutVec) ? Math.PI : Geom.AngleFromTo(connectorDirZ, impConnector.OutVec, out connectorDirY);
            if (!Geom.IsZero(angle))
            {
                Autodesk.Revit.DB.Line axis = null;
                if (hostObject != null)
                {
                    axis = Autodesk.Revit.DB.Line.CreateUnbound(connector.Origin, new XYZ(0.0, 0.0, 1.0));
                }
                else
                {
                    axis = Autodesk.Revit.DB.Line.CreateUnbound(connector.Origin, connectorDirY);
                }
                ElementTransformUtils.RotateElement(ImportCmd.ActiveDocument,
                            familyInstance.Id, axis, angle);
                ImportCmd.ActiveDocument.Regenerate();
            }
        }
        /// <summary>
        /// Rolls the instance about the connector's Z axis until its X axis matches the file width
        /// vector. Run after the out direction is fixed, so only the roll remains.
        /// </summary>
        private void alignToConnectorWidthDir(FamilyInstance familyInstance, ImpConnector impConnector, Connector connector)
        {
            XYZ connectorDirX = connector.CoordinateSystem.BasisX;
            XYZ connectorDirY = connector.CoordinateSystem.BasisY;
            XYZ axis = connector.CoordinateSystem.BasisZ;
            double angle = Geom.AngleFromTo(connectorDirX, impConnector.WidthVec, axis);
            if (!Geom.IsZero(angle))
            {
                Autodesk.Revit.DB.Line line = Autodesk.Revit.DB.Line.CreateUnbound(
                    connector.Origin, axis);
                ElementTransformUtils.RotateElement(ImportCmd.ActiveDocument,
                            familyInstance.Id, line, angle);
                ImportCmd.ActiveDocument.Regenerate();
            }
        }

        /// <summary>
        /// Brings one family connector onto its file connector: position, then out direction, then,
        /// for unhosted instances, the roll. A hosted instance is not moved; a position mismatch
        /// flips its facing instead.
        /// </summary>
        private void alignToConnector(FamilyInstance familyInstance, HostObject hostObject, ImpConnector impConnector, Connector connector)
        {
            XYZ diff = impConnector.Origin - connector.Origin;
            if (!Geom.IsZero(diff.GetLength()))
            {
                if (hostObject != null)
                {
                    familyInstance.flipFacing();
                }
                else {
                    ElementTransformUtils.MoveElement(ImportCmd.ActiveDocument, familyInstance.Id, diff);
                }
                ImportCmd.ActiveDocument.Regenerate();
            }
            alignToConnectorOutDir(familyInstance, hostObject, impConnector, connector);
            if (hostObject == null)
            {
              alignToConnectorWidthDir(familyInstance, impConnector, connector);
            }
            diff = impConnector.Origin - connector.Origin;
        }

        /// <summary>
        /// Swaps the origins of a two-connector list; lists of any other size are left alone.
        /// </summary>
        private void flipConnectorsType(FamilyInstance familyInstance, List<Connector> connectors)
        {
            if (connectors.Count != 2)
                return;
            
            XYZ origin0 = connectors[0].Origin;
            connectors[0].Origin = connectors[1].Origin;
            connectors[1].Origin = origin0;
        }

        /// <summary>
        /// Places a plain family instance by its connectors. One connector pairs with file
        /// connector 0 directly; otherwise two matching rounds find up to two pairs. Without pairs
        /// only the location point is moved to the file origin. The first pair is aligned fully;
        /// then either the hand orientation is matched (one pair, hand-oriented items) or the
        /// second pair's out direction. Exceptions are reported.
        /// </summary>
        public void AlignFamily(FamilyInstance familyInstance, HostObject hostObject, ImpItem impItem, Transform impTransform, List<ImpConnector> impConnectors)
        {
            try
            {
                List<Connector> connectors = familyInstance.MEPModel.ConnectorManager.GetList();
                Transform impTransformInverse = impTransform.Inverse;
                Dictionary<Connector, ImpConnector> alignConnectors = new Dictionary<Connector, ImpConnector>();

                LocationPoint actLocationPoint = familyInstance.Location as LocationPoint;
                try
                {
                    // With a single connector no matching is needed; it is paired with file
                    // connector 0.
                    if (familyInstance.MEPModel.ConnectorManager.Connectors.Size == 1)
                    {
                        alignConnectors.Add(RevitUtils.getFirstConnector(familyInstance.MEPModel.ConnectorManager), impConnectors[0]);
                    }
                    else
                    {
                        // Each call adds at most one pair, so two calls give up to two.
                        this.lookForMatchingConnector(familyInstance, connectors, impTransformInverse, impConnectors, ref alignConnectors);
                        this.lookForMatchingConnector(familyInstance, connectors, impTransformInverse, impConnectors, ref alignConnectors);
                    }
                }
                catch (Exception exc)
                {
                    ImportCmd.Reports.AddError(false, "Strange connectors?: " + exc.Message);
                }

                if (alignConnectors.Count == 0)
                { //not every family has connectors, like take offs --> just aling the locationpoint
                    XYZ diff = impTransform.Origin - actLocationPoint.Point;
                    ElementTransformUtils.MoveElement(ImportCmd.ActiveDocument, familyInstance.Id, diff);
                    ImportCmd.ActiveDocument.Regenerate();
                    return;
                }

                // Dictionary order puts the first pair found first, and that pair fixes position
                // and orientation.
                var alignConnector = alignConnectors.First();
                this.alignToConnector(familyInstance, hostObject, alignConnector.Value, alignConnector.Key);
                if (alignConnectors.Count == 1)
                {
                    if (impItem.HandOriented)
                    {
                        this.alignToFamilyHandOrientation(familyInstance, alignConnectors.First().Key, impTransform);
                    }
                }
                else {
                    // The second pair is aligned as if unhosted, rotating about its own Y axis.
                    var alignConnector2 = alignConnectors.Last();
                    this.alignToConnectorOutDir(familyInstance, null, alignConnector2.Value, alignConnector2.Key);
                }
            }
            catch (Exception exa)
            {
                ImportCmd.Reports.AddError(false, "Family alignment throw an exception: " + exa.Message);
            }
        }

        /// <summary>
        /// Reads three consecutive reals of a node, starting at index, as a point.
        /// </summary>
        private XYZ GetXmlPointData(IntPtr root_xml, int index)
        {
            double x = this.bXMLReader.GetRealData(root_xml, index);
            double y = this.bXMLReader.GetRealData(root_xml, index + 1);
            double z = this.bXMLReader.GetRealData(root_xml, index + 2);

            return new XYZ(x, y, z);
        }

        private XYZ GetXmlPointData(IntPtr root_xml)
        {
            return this.GetXmlPointData(root_xml, 0);
        }

        /// <summary>
        /// Reads a 16-value matrix in rows of four: entries 0–2, 4–6 and 8–10 are the X, Y and Z
        /// axes, entries 12–14 the origin, and entries 3, 7, 11 and 15 are not read. Only the
        /// origin is scaled to feet.
        /// </summary>
        private Transform GetXmlMatrixData(IntPtr root_xml)
        {
            Transform result = Transform.Identity;

            result.BasisX = this.GetXmlPointData(root_xml, 0);
            result.BasisY = this.GetXmlPointData(root_xml, 4);
            result.BasisZ = this.GetXmlPointData(root_xml, 8);
            result.Origin = this.GetXmlPointData(root_xml, 12).Multiply(ImportCmd.DrawingFeetFactor);
            return result;
        }
        private Transform MapConnector(ConnectorSet revitConnectorSet, ImpConnector impConnector)
        {
            Transform transformMatch = null;
            foreach (Connector connector in revitConnectorSet)
            {
                Transform ct = connector.CoordinateSystem;

                Transform cct = Transform.Identity;
                cct.BasisX = impConnector.WidthVec;
                cct.BasisY = impConnector.HeightVec;
                cct.BasisZ = impConnector.OutVec;

                transformMatch = cct.Inverse.Multiply(ct);
            }

            return transformMatch;
        }

        /// <summary>
        /// Returns the first end-type connector that references this one and belongs to a different
        /// element; null means the connector is open.
        /// </summary>
        public Connector GetConnectedConnector(Connector connector)
        {
            Connector trueInputConnector = null;
            foreach (Connector tmpCon in connector.AllRefs)
            {
                if (!RevitUtils.IsEndConnector(tmpCon.ConnectorType))
                {
                    continue;
                }

                if (!tmpCon.Owner.Id.IntegerValue.Equals(connector.Owner.Id.IntegerValue))
                {
                    trueInputConnector = tmpCon;
                    break;
                }
            }
            return trueInputConnector;
        }

        /// <summary>
        /// Uses the symbol already cached on impItem, otherwise asks RevitUtils.lookForFamilySymbol
        /// to fill that cache. A missing symbol is reported and null returned.
        /// </summary>
        public FamilySymbol GetFamilySymbol(ImpItem impItem)
        {
            FamilySymbol familySymbol = impItem.FamilySymbol as FamilySymbol;
            if (familySymbol == null)
            {
                if (RevitUtils.lookForFamilySymbol(impItem))
                {
                    familySymbol = impItem.FamilySymbol as FamilySymbol;
                }
            }
            ImportCmd.Reports.AddError(familySymbol != null, impItem,
                    string.Format("Family symbol '{0}'not found.", impItem.FamilySymbolName));

            return familySymbol;
        }

        /// <summary>
        /// Control points are scaled to feet like every other coordinate. Fewer than three points
        /// counts as failure, so the caller falls back to building the curve from stubs.
        /// </summary>
        public bool GetFlexPoints(System.IntPtr object_xml, out List<XYZ> points, List<ImpConnector> impConnectors)
        {
            points = null;
            System.IntPtr ctrl_points_xml = this.bXMLReader.GetChildByTag(object_xml, (int)XmlTags.SLX_VERTICES);
            if (ctrl_points_xml != System.IntPtr.Zero)
            {
                points = new List<XYZ>();
                int manyPoints = this.bXMLReader.ChildCount(ctrl_points_xml);
                for (int i = 0; i < manyPoints; i++)
                {
                    System.IntPtr point_xml = this.bXMLReader.GetChildByIndex(ctrl_points_xml, i);
                    points.Add(this.GetXmlPointData(point_xml).Multiply(ImportCmd.DrawingFeetFactor));
                }
            }
            // A missing or empty vertex list is reported; one or two points are not reported but
            // still fail the check below.
            ImportCmd.Reports.Add(points != null && points.Count > 0, "Flex pipe doesn't define any spline point");
            return points != null && points.Count > 2;
        }


        /// <summary>
        /// Returns the first connector at p within IsAlmostEqualTo's default tolerance, or null.
        /// </summary>
        public static Connector GetConnector(ConnectorSet connectors, XYZ p)
        {
            foreach (Connector connector in connectors)
            {
                if (connector.Origin.IsAlmostEqualTo(p))
                {
                    return connector;
                }
            }

            return null;
        }

        /// <summary>
        /// Returns the first connector not at p; for a two-ended curve given one end, this is the
        /// other end.
        /// </summary>
        public static Connector GetOtherConnector(ConnectorSet connectors, XYZ p)
        {
            foreach (Connector connector in connectors)
            {
                if (!connector.Origin.IsAlmostEqualTo(p))
                {
                    return connector;
                }
            }

            return null;
        }

        /// <summary>
        /// Sets a numeric parameter by name, looked up on the element and then on the family of an
        /// instance's symbol. A missing parameter is reported as a warning and read-only ones are
        /// skipped. With convert set, degrees become radians and lengths, areas and volumes are
        /// scaled by f, f² and f³ with the drawing factor f. Exceptions are ignored.
        /// </summary>
        public void SetParameter(
          Element element,
          ImpItem impItem,
          string key,
          double value,
          bool convert)
        {
            try
            {
                Parameter tmpParam = element.LookupParameter(key); 

                if (tmpParam == null)
                {
                    FamilyInstance fI = element as FamilyInstance;
                    if (fI != null && fI.Symbol != null && fI.Symbol.Family != null)
                    {
                        tmpParam = fI.Symbol.Family.LookupParameter(key);
                    }
                }

                ImportCmd.Reports.AddWarning(tmpParam != null, impItem, string.Format("Parameter '{0}' not found in the family parameters.", key));
                if (tmpParam != null && !tmpParam.IsReadOnly)
                {
                    // Example: an angle of 90 becomes π/2 ≈ 1.5708; an area of 2 becomes 2·f².
                    // Other parameter types are set unchanged.
                    if (convert)
                    {
                        double factor = ImportCmd.DrawingFeetFactor;
                        double fact = 1.0;
                        switch (tmpParam.Definition.ParameterType)
                        {
                            case ParameterType.Angle:
                                fact = Math.PI / 180.0;
                                break;
                            case ParameterType.Area:
                                fact = Math.Pow(factor, 2);
                                break;
                            case ParameterType.Length:
                                fact = factor;
                                break;
                            case ParameterType.Volume:
                                fact = Math.Pow(factor, 3);
                                break;
                            default:
                                break;
                        }
                        value *= fact;
                    }
                    tmpParam.Set(value);
                }
            }
            catch
            {
            }
        }
        /// <summary>
        /// Sorts names longest first, so a formula substitution cannot split a longer name.
        /// Example: with W and W1, replacing W first would turn W1 into W's value followed by 1.
        /// </summary>
        private int SortForCalc(ImpDimension left, ImpDimension right)
        {
            return right.Name.Length - left.Name.Length;
        }

        /// <summary>
        /// Writes the distance between the two connectors of a family instance into value; any
        /// other element or connector count leaves value unchanged and returns false.
        /// </summary>
        private bool connectorDistance(Element element, ref double value)
        {
            FamilyInstance familyInstance = element as FamilyInstance;
            if (familyInstance == null || familyInstance.MEPModel == null || familyInstance.MEPModel.ConnectorManager.Connectors.Size != 2)
                return false;
            XYZ xyzC1 = null;
            XYZ xyzC2 = null;
            foreach (Connector con in familyInstance.MEPModel.ConnectorManager.Connectors)
            {
                if (xyzC1 == null) {
                    xyzC1 = con.Origin;
                } else {
                    xyzC2 = con.Origin;
                }
            }
            value = xyzC1.DistanceTo(xyzC2);
            return true;
        }

        /// <summary>
        /// Gets a value for one dimension mapping: a file dimension, a constant, or a formula over
        /// the file dimensions. It is set through the name-based SetParameter only when the result
        /// is not NaN. Errors are reported, apart from formula failures, which show a dialog and
        /// disable the mapping.
        /// </summary>
        public void SetParameter(
          Element element,
          ImpItem impItem,
          MappingDimension mapItem,
          bool convert)
        {
            try
            {
                string revitDimName = mapItem.RevitDimName;
                double value = Double.NaN;
                if (mapItem.DimTypeItem == DimType.Dimension) {
                    // A file dimension missing from the object leaves NaN, so the parameter is not
                    // touched.
                    ImpDimension dimFound = impItem.ItemDimensions.Find(x => x.Equals(mapItem.ImpDimName));
                    if (dimFound != null) {
                        value = dimFound.Value;
                    }
                } else if (mapItem.DimTypeItem == DimType.Constant) {
                    value = mapItem.ConstValue;
                } else if (mapItem.DimTypeItem == DimType.Calculation) {
                    try {
                        if (mapItem.Formula != null) {
                            string theFormula = mapItem.Formula;
                            // Values are substituted for names longest first. Example: formula
                            // "A+B" with A=10 and B=2.5 becomes "10+2.5", which evaluates to 12.5.
                            impItem.ItemDimensions.Sort(SortForCalc);
                            foreach (ImpDimension dim in impItem.ItemDimensions) {
                                int indx = theFormula.IndexOf(dim.Name);
                                while (indx >= 0) {
                                    // Values are put in with the invariant culture, which is what
                                    // ExpressionCalculator parses.
                                    theFormula = theFormula.Replace(dim.Name, dim.Value.ToString(System.Globalization.CultureInfo.InvariantCulture));
                                    indx = theFormula.IndexOf(dim.Name);
                                }
                            }
                            // "connectorDist" is a keyword, not a formula; it is checked after
                            // substitution and takes the distance between the element's two
                            // connectors.
                            if (theFormula.Equals("connectorDist") == true) {
                                connectorDistance(element, ref value);
                            } else {
                                value = ExpressionCalculator.Calculate(theFormula);
                            }
                        }
                    } catch (Exception exf) {
                        // ReadParameters skips mappings whose ImpDimName is n/a, so the dialog
                        // appears once for each failing mapping.
                        TaskDialog.Show("Dimension mapping to 'calculate'", "Formula: \"" + mapItem.Formula + "\"\nFor parameter: " + mapItem.RevitDimName + " parsing failed.\n" + exf.Message);
                        //mapping will be removed from mappings
                        mapItem.ImpDimName = ImpDimension.NotApplicable;
                        mapItem.Formula = null;
                    }
                }
                // NaN means no value could be found, as with a missing dimension or a failed
                // connector distance.
                if (!Double.IsNaN(value)) {
                    this.SetParameter(element, impItem, revitDimName, value, convert);
                }
            } catch (Exception exe) {
                ImportCmd.Reports.AddError(false, string.Format("Parameter '{0}' can't be evaluated: {1}", mapItem.RevitDimName, exe.Message));
            }
        }

        /// <summary>
        /// Round sections set the diameter from the file width; others set width and height,
        /// exchanged when swap is true. Values are already in feet, so no conversion is requested.
        /// </summary>
        private void setCurveConnectorParameter(
          MEPCurve curve,
          ImpItem impItem,
          ImpConnector impConnector,
          bool swap)
        {
            if (impConnector.Shape == ConnectorProfileType.Round)
            {
                this.SetParameter(curve, impItem, Constants.ParameterDiameter, impConnector.Width, false);
            }
            else
            {
                this.SetParameter(curve, impItem, Constants.ParameterWidth, swap ? impConnector.Height : impConnector.Width, false);
                this.SetParameter(curve, impItem, Constants.ParameterHeight, swap ? impConnector.Width : impConnector.Height, false);
            }
        }

        /// <summary>
        /// Creates a two-foot stub curve, in the domain of the first family connector, that starts
        /// at the file connector (optionally moved away) and runs along its out direction.
        /// newFirstConnector is the stub end at the start point. Any failure returns null.
        /// </summary>
        public MEPCurve CreateMEPCurve(
          ImpItem impItem,
          ImpConnector impConnector,
          ConnectorSet connectors,
          bool moveAway,
          bool checkHeightWidth,
          out Connector newFirstConnector,
          string partTypeName = "")
        {
            MEPCurve newCurve = null;
            newFirstConnector = null;

            try
            {
                // The nested sub-transaction lets any failure below undo the stub without touching
                // the caller's work.
                using (SubTransaction t1 = new SubTransaction(ImportCmd.ActiveDocument))
                {
                    t1.Start();

                    // The first family connector's domain chooses duct, pipe or cable tray for the
                    // stub.
                    Connector firstExistingConnector = RevitUtils.getFirstConnector(connectors);
                    XYZ newCon0XYZ = moveAway ? impConnector.Origin + Constants.MoveAwayVector : impConnector.Origin;
                    // The stub runs two feet along the out vector. Example: start (1,0,0), out
                    // (0,0,1) gives an end at (1,0,2).
                    XYZ newCon1XYZ = newCon0XYZ + (2.0 * impConnector.OutVec);

                    if (firstExistingConnector.Domain == Domain.DomainHvac)
                    {
                        DuctType ductType = this.GetDuctCurveType(impConnector.Shape, false) as DuctType;
                        newCurve = Duct.Create(
                              ImportCmd.ActiveDocument,
                                /* systemTypeId */ null,
                                ductType.Id,
                                ductType.LevelId,
                                newCon0XYZ,
                                newCon1XYZ);
                    }
                    else if (firstExistingConnector.Domain == Domain.DomainPiping)
                    {
                        PipeType pipeType = this.GetPipeCurveType(false) as PipeType;
                        newCurve = Pipe.Create(
                              ImportCmd.ActiveDocument,
                                /* systemTypeId */ null,
                                pipeType.Id,
                                pipeType.LevelId,
                                newCon0XYZ,
                                newCon1XYZ);
                    }
                    else if (firstExistingConnector.Domain == Domain.DomainCableTrayConduit)
                    {
                        FilteredElementCollector collectorFamiliy = new FilteredElementCollector(ImportCmd.ActiveDocument)
                            .OfCategory(BuiltInCategory.OST_CableTray)
                            .WhereElementIsNotElementType();
                        FilteredElementCollector collectorFamiliyTypes = new FilteredElementCollector(ImportCmd.ActiveDocument)
                            .OfClass(typeof(Autodesk.Revit.DB.Electrical.CableTrayType));
                        Autodesk.Revit.DB.Element cableTrayTypeSearched = null;
                        // The tray type is chosen by name from the part type text; First throws
                        // when no such type exists, which ends in the catch below and a null
                        // result.
                        if (partTypeName.ToLower().Contains("ladder"))
                        {
                            cableTrayTypeSearched = collectorFamiliyTypes.First(e => e.Name.Equals("Ladder Cable Tray"));
                        }
                        else 
                        {
                            cableTrayTypeSearched = collectorFamiliyTypes.First(e => e.Name.Equals("Channel Cable Tray"));
                        }
                        newCurve = Autodesk.Revit.DB.Electrical.CableTray.Create(
                          ImportCmd.ActiveDocument,
                          cableTrayTypeSearched.Id,
                          newCon0XYZ,
                          newCon1XYZ,
                          ElementId.InvalidElementId);
                    }

                    // The stub is given the file connector's size before its start connector is
                    // looked up by position.
                    this.setCurveConnectorParameter(newCurve, impItem, impConnector, false);
                    newFirstConnector = GetConnector(newCurve.ConnectorManager.Connectors, newCon0XYZ);

                    // Rectangular-section domains are rolled a quarter turn about the stub axis
                    // when the stub's X axis is not parallel to the file width.
                    if (firstExistingConnector.Domain == Domain.DomainHvac && checkHeightWidth
                      || firstExistingConnector.Domain == Domain.DomainCableTrayConduit)
                    {
                        if (!impConnector.WidthVec.IsParallel(newFirstConnector.CoordinateSystem.BasisX))
                        {
                            Autodesk.Revit.DB.Line axis = Autodesk.Revit.DB.Line.CreateUnbound(newFirstConnector.Origin, newFirstConnector.CoordinateSystem.BasisZ);
                                ElementTransformUtils.RotateElement(
                                    ImportCmd.ActiveDocument, newCurve.Id, axis, Math.PI / 2.0);
                        }
                    }

                    t1.Commit();
                }
                // Regeneration after commit makes the stub's connectors current for the fitting
                // call that follows.
                ImportCmd.ActiveDocument.Regenerate();
            }
            catch (Exception)
            {
                // The sub-transaction was rolled back, so the curve is gone.
                newCurve = null;
            }
            return newCurve;
        }

        /// <summary>
        /// Finds the closest point, on any created curve segment not nearly parallel to the
        /// connector's out vector (tolerance 0.1), to the connector origin and returns that
        /// distance; double.MaxValue and a null point when none qualifies.
        /// </summary>
        private double GetVirtualPOrigin(ImpConnector impConnector, out XYZ pointOnSegment)
        {
            pointOnSegment = null;
            double result = Double.MaxValue;
            XYZ impConnectorOutToPoint = impConnector.Origin;
            XYZ impConnectorOutNormalizedBasisZ = impConnector.OutVec;
            try
            {

                foreach (CreatedCurveSegment curveSegment in this.createdCurveSegments)
                {
                    XYZ pointOnSegmentCand;
                    curveSegment.Segment.ClosestLineSegmentPointTo(impConnectorOutToPoint, out pointOnSegmentCand);
                    if (!impConnectorOutNormalizedBasisZ.IsParallel(curveSegment.Segment.Direction, 0.1)
                        && pointOnSegmentCand.DistanceTo(impConnectorOutToPoint) < result)
                    {
                        pointOnSegment = pointOnSegmentCand;
                        result = pointOnSegmentCand.DistanceTo(impConnectorOutToPoint);
                    }
                }
            }
            catch
            {
                // nothing, result is still invalid.
            }
            return result;
        }

        /// <summary>
        /// Finds the registered connector closest to the file connector, within maxDistance, with
        /// the same shape and facing the opposite way, so it can mate with it. An exact position
        /// hit ends the search early; null when none is found or a connector throws.
        /// </summary>
        private Connector GetNeighboredBranchConnector(ImpConnector impConnector, double maxDistance)
        {
            if (impConnector == null)
            {
                return null;
            }
            Connector result = null;
            double minDistance = Double.MaxValue;
            XYZ impConnectorOutToPoint = impConnector.Origin;
            XYZ impConnectorOutNormalizedBasisZ = impConnector.OutVec.Negate();
            
            try
            {
                foreach (KeyValuePair<XYZ, CreatedConnector> createdFamConPair in this.connectorDictionary)
                {
                    if ((createdFamConPair.Value != null)
                     && (createdFamConPair.Value.Connector != null)
                     && (createdFamConPair.Value.Connector.CoordinateSystem != null)
                     && (createdFamConPair.Value.Connector.Shape == impConnector.Shape)
                     && createdFamConPair.Value.Connector.CoordinateSystem.BasisZ.IsCodirectionalTo(impConnectorOutNormalizedBasisZ))
                    {
                        double distance = createdFamConPair.Key.DistanceTo(impConnectorOutToPoint);
                        if (distance < minDistance && distance < maxDistance)
                        {
                            result = createdFamConPair.Value.Connector;
                            minDistance = distance;
                            if (Geom.IsZero(minDistance))
                            {
                                break;
                            }
                        }
                    }
                }
            }
            catch (Exception)
            {
                // nothing, result is still invalid.
            }
            return result;
        }

        /// <summary>
        /// Builds a take-off with NewTakeoffFitting on the created curve that passes through its
        /// attachment point, starting from the branch-side connector. A missing branch neighbour is
        /// replaced by a one-foot dummy curve, and a family-owned neighbour gets a second dummy
        /// curve. Dummies are deleted afterwards unless kept as a link. The sub-transaction commits
        /// only when a take-off was created.
        /// </summary>
        public FamilyInstance CreateTakeOff(
          System.IntPtr object_xml,
          ImpItem impItem,
          ConnectorSet connectors)
        {
            SubTransaction t1 = new SubTransaction(ImportCmd.ActiveDocument);
            t1.Start();
            FamilyInstance resultTakeOff = null;

            List<ImpConnector> impConnectors;
            this.ReadConnectors(object_xml, out impConnectors);

            // The domain of the placed instance's first connector selects duct or pipe for the
            // dummy curve.
            Connector firstExistingConnector = RevitUtils.getFirstConnector(connectors);

            XYZ impPOrigin = null;
            ImpConnector foundImpConnector = null;
            ImpConnector foundImpConnectorOther = null;
            // The file connector with a POrigin is the one on the main curve; the other one is the
            // branch end.
            foreach (ImpConnector impC in impConnectors)
            {
                if(impC.POrigin != null) {
                    foundImpConnector = impC;
                    impPOrigin = impC.POrigin;
                } else {
                    foundImpConnectorOther = impC;
                }
            }
            ImportCmd.Reports.Add(foundImpConnector != null && foundImpConnectorOther != null, impItem,
                "Take-off POrigin not defined, try the find the owner via a 'closest connector'?");
            // Without a POrigin, the connector closer to a created segment is taken as the
            // main-curve side, and its closest point on that segment is used instead. On a tie the
            // second connector wins.
            if (foundImpConnector == null) {
                XYZ poInt0;
                double actDist0 = GetVirtualPOrigin(impConnectors[0], out poInt0);
                XYZ poInt1;
                double actDist1 = GetVirtualPOrigin(impConnectors[1], out poInt1);
                if (actDist0 < actDist1) {
                    impPOrigin = poInt0;
                    foundImpConnector = impConnectors[0];
                    foundImpConnectorOther = impConnectors[1];
                } else {
                    impPOrigin = poInt1;
                    foundImpConnector = impConnectors[1];
                    foundImpConnectorOther = impConnectors[0];
                }
            }

            if (foundImpConnector != null && foundImpConnectorOther != null)
            {
                try
                {
                    double impPOriginDist = impPOrigin.DistanceTo(foundImpConnectorOther.Origin);
                    // An existing neighbour facing the branch end within 1.0 is preferred to a new
                    // dummy curve.
                    Connector neighboreOtherConnector = GetNeighboredBranchConnector(foundImpConnectorOther, 1.0);
                    MEPCurve dummyCurve = null;
                    if (neighboreOtherConnector == null) 
                    {
                        // The dummy curve runs one unit from the branch end along its out vector
                        // and gets the branch connector's size.
                        XYZ newCon0XYZ = foundImpConnectorOther.Origin;
                        XYZ newCon1XYZ = foundImpConnectorOther.Origin + foundImpConnectorOther.OutVec;
                        if (firstExistingConnector.Domain == Domain.DomainHvac)
                        {
                            DuctType ductType = this.GetDuctCurveType(impItem.Shape, false) as DuctType;
                            dummyCurve =  Duct.Create(
                                  ImportCmd.ActiveDocument,
                                /* systemTypeId */ null,
                                ductType.Id,
                                ductType.LevelId,
                                newCon0XYZ,
                                newCon1XYZ);
                        } else {
                            dummyCurve = Pipe.Create(
                                  ImportCmd.ActiveDocument,
                                /* systemTypeId */ null,
                                this.GetPipeCurveType(false).Id,
                                this.GetPipeCurveType(false).LevelId,
                                newCon0XYZ,
                                newCon1XYZ);
                        }
                        this.setCurveConnectorParameter(dummyCurve, impItem, foundImpConnectorOther, false);
                        neighboreOtherConnector = GetConnector(dummyCurve.ConnectorManager.Connectors, newCon0XYZ);
                    }

                    MEPCurve dummyCurve2 = null;
                    if (neighboreOtherConnector != null) {
                        try {
                            foreach (CreatedCurveSegment ccsCand in this.createdCurveSegments) {
                                // Only a created segment that contains the attachment point can
                                // carry the take-off.
                                if (ccsCand.IsLocateOn(impPOrigin)) {
                                    Connector usedConnector = neighboreOtherConnector;
                                    XYZ no1Cand = new XYZ(10,10,10);
                                    // NewTakeoffFitting needs a curve connector, so a family-owned
                                    // neighbour gets a one-unit dummy duct running backwards from
                                    // its connector.
                                    if (!(neighboreOtherConnector.Owner is MEPCurve)) {
                                        DuctType ductType = this.GetDuctCurveType(impItem.Shape, false) as DuctType;
                                        dummyCurve2 = Duct.Create(
                                            ImportCmd.ActiveDocument,
                                            /* systemTypeId */ null,
                                            ductType.Id,
                                            ductType.LevelId,
                                            neighboreOtherConnector.Origin,
                                            neighboreOtherConnector.Origin - neighboreOtherConnector.CoordinateSystem.BasisZ);
                                        this.setCurveConnectorParameter(dummyCurve2, impItem, impConnectors[1], false);
                                        usedConnector = GetConnector(dummyCurve2.ConnectorManager.Connectors, neighboreOtherConnector.Origin);
                                    }
                                    if (resultTakeOff == null) {
                                        XYZ no1 = usedConnector.Origin;
                                        resultTakeOff = ImportCmd.CreationDocument.NewTakeoffFitting(usedConnector, ccsCand.MEPCurveInstance);
                                        // When creating the take-off moved the dummy's end, the
                                        // dummy's far end is put back on the neighbour and
                                        // connected, and the dummy is kept as the link.
                                        if ((dummyCurve2 != null) && (!no1.IsAlmostEqualTo(usedConnector.Origin)))
                                        {  // it seems to be different sides
                                            Connector dummyConnector = GetOtherConnector(dummyCurve2.ConnectorManager.Connectors, usedConnector.Origin);
                                            dummyConnector.Origin = no1;
                                            dummyConnector.ConnectTo(neighboreOtherConnector);
                                            dummyCurve2 = null;
                                            break;
                                        }
                                        break;
                                    } else {
                                        ImportCmd.Reports.AddError(false, impItem, "Duplicate attached take-off owner found.");
                                    }
                                    break;
                                }
                            }
                        } catch (Exception excR) {
                          ImportCmd.Reports.AddError(false, impItem, excR.Message);
                        }
                        // The dummy curves are deleted once the attempt is over, unless the second
                        // dummy was kept above.
                        if (dummyCurve != null)
                        {
                          ImportCmd.ActiveDocument.Delete(dummyCurve.Id);
                        }
                        if (dummyCurve2 != null)
                        {
                          ImportCmd.ActiveDocument.Delete(dummyCurve2.Id);
                        }
                    }
                }
                catch
                {
                    resultTakeOff = null;
                }
            }

            // Commit keeps the take-off; rollback also removes the dummy curves.
            if (resultTakeOff != null)
            {
                t1.Commit();
            }
            else
            {
                t1.RollBack();
            }
            return resultTakeOff;
        }

        /// <summary>
        /// Creates a flex duct or flex pipe from the file's spline points, or, when there are fewer
        /// than three points or creation fails, between two one-foot stubs at the file connectors,
        /// which are deleted afterwards. The sub-transaction commits only when a curve exists;
        /// otherwise null is returned with everything undone.
        /// </summary>
        public MEPCurve CreateFlexCurve(System.IntPtr object_xml, ImpItem impItem, MEPCurveType curveType,
          List<ImpConnector> impConnectors)
        {
            MEPCurve resultCurve = null;
            Autodesk.Revit.DB.Mechanical.FlexDuctType flexDuctType = curveType as Autodesk.Revit.DB.Mechanical.FlexDuctType;
            Autodesk.Revit.DB.Plumbing.FlexPipeType flexPipeType = curveType as Autodesk.Revit.DB.Plumbing.FlexPipeType;

            SubTransaction t1 = new SubTransaction(ImportCmd.ActiveDocument);
            t1.Start();
            try
            {
                List<XYZ> points;
                if (this.GetFlexPoints(object_xml, out points, impConnectors))
                {
                    MEPCurve newEl0 = null;
                    if (flexDuctType == null)
                    {
                        newEl0 = ImportCmd.CreationDocument.NewFlexPipe(points, flexPipeType);
                    }
                    else
                    {
                        newEl0 = ImportCmd.CreationDocument.NewFlexDuct(points, flexDuctType);
                    }
                    resultCurve = newEl0;
                }
            }
            catch
            {
                // Rollback and restart give the fallback below a clean sub-transaction.
                resultCurve = null;
                t1.RollBack();
                t1.Start();
            }

            if (resultCurve == null)
            {
                t1.RollBack();
                t1.Start();

                try
                {
                    // Each stub runs one unit from its file connector along the out vector and
                    // gets the object's parameters, so the flex ends pick up the file size.
                    XYZ p0 = impConnectors[0].Origin;
                    XYZ p1 = impConnectors[0].Origin + impConnectors[0].OutVec;
                    
                    MEPCurve tmpCurve0 = null;
                    Connector tmpCon0;
                    if (flexDuctType != null)
                    {
                        DuctType ductType = this.GetDuctCurveType(impItem.Shape, false) as DuctType;
                        tmpCurve0 = Duct.Create(
                          ImportCmd.ActiveDocument,
                          null,
                          ductType.Id,
                          ductType.LevelId,
                          p0,
                          p1);
                    }
                    else
                    {
                        tmpCurve0 = Pipe.Create(
                          ImportCmd.ActiveDocument,
                          null,
                          GetPipeCurveType(false).Id,
                          GetPipeCurveType(false).LevelId,
                          p0,
                          p1);
                    }
                    this.ReadParameters(object_xml, tmpCurve0, impItem);
                    tmpCon0 = GetConnector(tmpCurve0.ConnectorManager.Connectors, p0);

                    XYZ p2 = impConnectors[1].Origin;
                    XYZ p3 = impConnectors[1].Origin + impConnectors[1].OutVec;
                    MEPCurve tmpCurve1 = null;
                    if (flexDuctType != null)
                    {
                        DuctType ductType = this.GetDuctCurveType(impItem.Shape, false) as DuctType;
                        tmpCurve1 = Duct.Create(
                          ImportCmd.ActiveDocument,
                          null,
                          ductType.Id,
                          ductType.LevelId,
                          p2,
                          p3);
                    }
                    else
                    {
                        tmpCurve1 = Pipe.Create(
                          ImportCmd.ActiveDocument,
                          null,
                          GetPipeCurveType(false).Id,
                          GetPipeCurveType(false).LevelId,
                          p2,
                          p3);
                    }
                    this.ReadParameters(object_xml, tmpCurve1, impItem);

                    Connector tmpCon1 = GetConnector(tmpCurve1.ConnectorManager.Connectors, p2);

                    // The flex curve is created between the stub start connectors; the stubs are
                    // deleted once it exists.
                    if (tmpCon0 != null && tmpCon1 != null)
                    {
                        MEPCurve newEl1 = null;
                        if (flexDuctType == null)
                        {
                            newEl1 = ImportCmd.CreationDocument.NewFlexPipe(tmpCon0, tmpCon1, flexPipeType);
                        }
                        else
                        {
                            newEl1 = ImportCmd.CreationDocument.NewFlexDuct(tmpCon0, tmpCon1, flexDuctType);
                        }
                        resultCurve = newEl1;
                        ImportCmd.ActiveDocument.Delete(tmpCurve0.Id);
                        ImportCmd.ActiveDocument.Delete(tmpCurve1.Id);
                    }
                }
                catch
                {
                    resultCurve = null;
                }
            }

            if (resultCurve != null)
            {
                t1.Commit();
            }
            else
            {
                t1.RollBack();
            }

            return resultCurve;
        }

        /// <summary>
        /// Turns collected candidates into MEP systems. A candidate whose name matches an existing
        /// system of the same kind (ignoring case) is left alone; otherwise, with more than one
        /// connector, a new mechanical or piping system is created from a root connector and the
        /// remaining ones. Problems are reported.
        /// </summary>
        public void CheckMEPSystemCandidates()
        {
            try
            {
                if (this.MEPSystems == null)
                {
                    this.MEPSystems = RevitUtils.lookForMEPSystems();
                }
                foreach (ImpSystemCandidate systemCandidat in this.impSystemCandidates)
                {
                    MEPSystem actSystem = null;
                    foreach (MEPSystem existingSystem in this.MEPSystems)
                    {

                        // Duct candidates compare only with mechanical systems and pipe candidates
                        // only with piping systems.
                        if (systemCandidat.Domain == Domain.DomainHvac
                          && !(existingSystem is MechanicalSystem))
                            continue;
                        if (systemCandidat.Domain == Domain.DomainPiping
                          && !(existingSystem is PipingSystem))
                            continue;

                        if (existingSystem.Name.Equals(systemCandidat.Name, StringComparison.OrdinalIgnoreCase))
                        {
                            actSystem = existingSystem;
                            break;
                        }
                    }

                    // A single connector is not enough to form a new system.
                    if (actSystem == null && systemCandidat.ConnectorCount() > 1)
                    { // next, check, if it is possible to create a new MEP System
                        Connector rootConnectorForNewSystem = null;
                        ConnectorSet destinationConnectorsForNewSystem = null;

                        // Root choice: a lone outgoing connector, else a lone incoming one, else
                        // the first bidirectional one with the rest as destinations. Example: one
                        // out and three in connectors give the out connector as root and the three
                        // as destinations.
                        if (systemCandidat.ConnectorsOut.Size == 1)
                        { // we have the optimal entry point for the new system (source equipment)
                            rootConnectorForNewSystem = RevitUtils.getFirstConnector(systemCandidat.ConnectorsOut);
                            destinationConnectorsForNewSystem = systemCandidat.ConnectorsIn;
                        }
                        else if (systemCandidat.ConnectorsIn.Size == 1)
                        { // we have the optimal entry point for the new system (source equipment), korrected direction
                            rootConnectorForNewSystem = RevitUtils.getFirstConnector(systemCandidat.ConnectorsIn);
                            destinationConnectorsForNewSystem = systemCandidat.ConnectorsOut;
                        }
                        else if (systemCandidat.ConnectorsBidirectional.Size > 0)
                        {
                            foreach (Connector con in systemCandidat.ConnectorsBidirectional)
                            {
                                if (rootConnectorForNewSystem == null)
                                {
                                    rootConnectorForNewSystem = con;
                                }
                                else
                                {
                                    if (destinationConnectorsForNewSystem == null)
                                    {
                                        destinationConnectorsForNewSystem = new ConnectorSet();
                                    }
                                    destinationConnectorsForNewSystem.Insert(con);
                                }
                            }
                        }
                        else
                        {
                            ImportCmd.Reports.AddError(false, "Invalid system definition. Can't identify a singleton system root.");
                        }

                        // A system is created only when both a root and at least one destination
                        // were found; otherwise each missing part is reported.
                        if (rootConnectorForNewSystem != null && destinationConnectorsForNewSystem != null)
                        {
                            if (systemCandidat.Domain == Domain.DomainHvac)
                            {
                                actSystem = ImportCmd.CreationDocument.NewMechanicalSystem
                                    (rootConnectorForNewSystem, destinationConnectorsForNewSystem, systemCandidat.DuctSystemType);
                            }
                            else if (systemCandidat.Domain == Domain.DomainPiping)
                            {
                                actSystem = ImportCmd.CreationDocument.NewPipingSystem
                                    (rootConnectorForNewSystem, destinationConnectorsForNewSystem, systemCandidat.PipeSystemType);
                            }
                        }
                        else
                        {
                            ImportCmd.Reports.AddError(rootConnectorForNewSystem != null, "Invalid system definition, system is not created. Base equipment connector was not found.");
                            ImportCmd.Reports.AddError(destinationConnectorsForNewSystem != null, "Invalid system definition, system is not created. No other connectors were found, to add them to the system.");
                        }
                    }
                }
            }
            catch (Exception exo)
            {
                ImportCmd.Reports.AddError(false, "MEP system creation exception: " + exo.Message); 
            }
        }

        /// <summary>
        /// For a tray whose axis is exactly vertical, turns it about its own axis until its X axis
        /// lines up with the file width direction, and returns its id for the later connected-tray
        /// check; non-vertical trays are left alone and give null.
        /// </summary>
        public ElementId checkAndRotateCableTray(Autodesk.Revit.DB.Electrical.CableTray cableTray, List<ImpConnector> lstImpConnectors)
        {
            Connector firstConnector = null;
            ConnectorManager connectorManager = cableTray.ConnectorManager;
            XYZ cableTrayAxis = null;
        
            ElementId cableTrayId = null;
            firstConnector = RevitUtils.getFirstConnector(connectorManager);
            cableTrayAxis = firstConnector.CoordinateSystem.BasisZ.Normalize();
            if (cableTrayAxis.Z == 1 || cableTrayAxis.Z == -1)
            {
                cableTrayId = cableTray.Id;
                XYZ cableTrayBasisX = firstConnector.CoordinateSystem.BasisX.Normalize();
                XYZ impCableTrayY = lstImpConnectors[0].WidthVec.Normalize();
                if (!impCableTrayY.IsParallel(cableTrayBasisX))
                {
                    Autodesk.Revit.DB.Line line = (cableTray.Location as LocationCurve).Curve as Autodesk.Revit.DB.Line;
                    XYZ direction = line.GetEndPoint(1) - line.GetEndPoint(0);
                    Autodesk.Revit.DB.Line line2 = Autodesk.Revit.DB.Line.CreateUnbound(line.Origin, direction);
                    // The rotation angle is the angle between the two directions. Example: width
                    // (1,0,0) against tray X (0,1,0) gives π/2.
                    double angleDegree = 180d / System.Math.PI * impCableTrayY.AngleTo(cableTrayBasisX);
                    cableTray.Location.Rotate(line2, angleDegree * (Math.PI / 180d));
                }
            }
            return cableTrayId;
        }

        /// <summary>
        /// For every tray recorded by checkAndRotateCableTray, turns it half around its axis when a
        /// connected neighbour's X axis points against the tray connector's Y axis (negative dot
        /// product). At most one turn per tray, because the loop breaks after rotating.
        /// </summary>
        public void checkAndRotateConnectedCableTray()
        {
            Connector actCableTrayConnector = null;
            XYZ cableTrayConnectorY = null;
            XYZ connectedCableTrayConnectorBasisX = null;
            foreach (ElementId elementId in this.lstCableTrayCheck)
            {
                Autodesk.Revit.DB.Electrical.CableTray cableTray = ImportCmd.ActiveDocument.GetElement(elementId) as Autodesk.Revit.DB.Electrical.CableTray;

                foreach (Connector connector in cableTray.ConnectorManager.Connectors)
                {
                    actCableTrayConnector = GetConnectedCableTrayConnector(connector);
                    if (actCableTrayConnector != null)
                    {
                        cableTrayConnectorY = connector.CoordinateSystem.BasisY.Normalize();
                        connectedCableTrayConnectorBasisX = actCableTrayConnector.CoordinateSystem.BasisX.Normalize();
                        double dotP = connectedCableTrayConnectorBasisX.DotProduct(cableTrayConnectorY);
                        double angle = connectedCableTrayConnectorBasisX.AngleTo(cableTrayConnectorY);
                        if (dotP < 0.0)
                        {
                            Autodesk.Revit.DB.Line line = (cableTray.Location as LocationCurve).Curve as Autodesk.Revit.DB.Line;
                            XYZ direction = line.GetEndPoint(1) - line.GetEndPoint(0);
                            Autodesk.Revit.DB.Line line2 = Autodesk.Revit.DB.Line.CreateUnbound(line.Origin, direction);
                            cableTray.Location.Rotate(line2, (Math.PI));
                            break;
                        }
                    }
                }
            }
        }
        /// <summary>
        /// Returns the first connector referencing this one that is either in the cable tray domain
        /// or owned by another element; null when none.
        /// </summary>
        public Connector GetConnectedCableTrayConnector(Connector connector)
        {
            Connector trueInputConnector = null;
            foreach (Connector tmpCon in connector.AllRefs)
            {
                if (tmpCon.Domain == Domain.DomainCableTrayConduit
                  || !tmpCon.Owner.Id.IntegerValue.Equals(connector.Owner.Id.IntegerValue))
                {
                    trueInputConnector = tmpCon;
                    break;
                }
            }
            return trueInputConnector;
        }

        /// <summary>
        /// Null until ReadMappings runs.
        /// </summary>
        public MappingFamilyDictionary MappingFamilyDictionary
        {
            get { return this.mappingFamilyDictionary; }
        }
        /// <summary>
        /// One item per distinct object name, filled by ReadMappings and read by every creation
        /// pass.
        /// </summary>
        public List<ImpItem> ImpFamilyItemMapping
        {
            get { return this.impFamilyItemMapping; }
        }

        /// <summary>
        /// Builds the mapping data before import: the object count for the progress bar, the
        /// service names, and one ImpItem per object name with its connector shape and sorted
        /// dimension names. Returns true when the file has a root element, even without an objects
        /// node.
        /// </summary>
        public bool ReadMappings()
        {
            bool retValue = false;
            this.mappingFamilyDictionary = new MappingFamilyDictionary();
            this.impFamilyItemMapping = new List<ImpItem>();
            System.IntPtr rootEl_xml = this.bXMLReader.RootElement();
            if (rootEl_xml != System.IntPtr.Zero)
            {
                retValue = true;

                this.bXMLReader.Lock(rootEl_xml);
                System.IntPtr objects_xml = this.bXMLReader.GetChildByTag(rootEl_xml, (int)XmlTags.SLX_OBJECTS);
                if (objects_xml != System.IntPtr.Zero)
                {
                    this.bXMLReader.Lock(objects_xml);

                    this.manyImpObjs = this.bXMLReader.ChildCount(objects_xml);

                    // The service mapping is cleared first, so it holds only the service names of
                    // this file.
                    ImportCmd.ImpServiceSystem.clear();
                    for (int i = 0; i < this.manyImpObjs; i++)
                    {
                        IntPtr object_xml = this.bXMLReader.GetChildByIndex(objects_xml, i);
                        bXMLReader.Lock(object_xml);
                        IntPtr idName_xml = this.bXMLReader.GetChildByTag(object_xml, (int)XmlTags.SLX_NAME);
                        string idName = this.bXMLReader.GetTextData(idName_xml);

                        System.IntPtr services_xml = this.bXMLReader.GetChildByTag(object_xml, (int)XmlTags.SLX_SERVICES);
                        System.IntPtr service_xml = this.bXMLReader.GetChildByIndex(services_xml, 0);
                        string fabName = this.bXMLReader.GetTextData(service_xml);
                        ImportCmd.ImpServiceSystem.addFABentry(fabName);

                        ImpItem impItem = new ImpItem(idName, this.MappingFamilyDictionary);
                        // The Contains check keeps only one item per object name; later objects
                        // with that name add nothing.
                        if (!this.impFamilyItemMapping.Contains(impItem))
                        {
                            List<ImpConnector> impConnectors;
                            // The first connector's shape is taken as the item's shape; objects
                            // without connectors keep the item's default.
                            if (this.ReadConnectors(object_xml, out impConnectors) && impConnectors.Count > 0) {
                              impItem.Shape = impConnectors[0].Shape;
                            }

                            System.IntPtr dimensions_xml = this.bXMLReader.GetChildByTag(object_xml, (int)XmlTags.SLX_PROPERTIES);
                            if (dimensions_xml != System.IntPtr.Zero)
                            {
                                this.bXMLReader.Lock(dimensions_xml);
                                int manyDims = this.bXMLReader.ChildCount(dimensions_xml);
                                for (int j = 0; j < manyDims; j++)
                                {
                                    System.IntPtr dim_xml = this.bXMLReader.GetChildByIndex(dimensions_xml, j);
                                    this.bXMLReader.Lock(dim_xml);
                                    string dimName = this.bXMLReader.GetTextAttribute(dim_xml, (int)XmlTags.SLX_NAME);
                                    // Only the names matter at this stage; values are filled per
                                    // object by ReadParameters.
                                    impItem.ItemDimensions.Add(new ImpDimension(dimName, 0.0));
                                    this.bXMLReader.Unlock(dim_xml, false);
                                }
                                impItem.ItemDimensions.Sort();
                                this.bXMLReader.Unlock(dimensions_xml, false);
                            }
                            // The "n/a" entry is put at index 0 after sorting, so it stays
                            // first in the list, also for an object without dimensions (the
                            // mapping dialog falls back to entry 0). ReadParameters skips any
                            // mapping whose ImpDimName is "n/a".
                            impItem.ItemDimensions.Insert(0, new ImpDimension(ImpDimension.NotApplicable, 0.0));
                            this.impFamilyItemMapping.Add(impItem);
                        }
                        this.bXMLReader.Unlock(object_xml, false);
                    }
                    this.bXMLReader.Unlock(objects_xml, false);
                }
                this.bXMLReader.Unlock(rootEl_xml, false);
            }

            return retValue;
        }
    }
}
