using Autodesk.Revit.DB;
using Autodesk.Revit.DB.Mechanical;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using RVTFabExchange.Export;


namespace RVTFabExchange.Import
{
    internal partial class MappingUI : Form
    {
        private RIFReader           RIFFile;
        private FamilyLoader        familyLoader;
        private string              BIXfamilyMappingFile;
        /// <summary>
        /// Stays false until the constructor has bound the list, built the tree and filled the
        /// controls. Binding the DataSource raises SelectedIndexChanged early, and
        /// findFamilyOrCurve also checks this flag, so those early events do nothing instead of
        /// reading a half-built form.
        /// </summary>
        private bool                initializingComplete;
        public  MappingServiceSystem impServiceSystem;

        /// <summary>
        /// Regex alternation of excluded categories. Null or empty means nothing is excluded.
        /// </summary>
        private string              excludeFamilyPattern;

        /// <summary>
        /// Category name to the families and curve types shown under it. It is null until
        /// initFamilyTree runs, and findFamilyOrCurve checks for that.
        /// </summary>
        private Dictionary<string, List<Element>> elementDictionary;

        /// <summary>
        /// Create an instance of MappingUI type. This is a filing dialog box 
        /// to create mapping between the families used in the BIX definition and the defined categorues.
        /// </summary>
        /// <param name="RIFFile">A BIX/export.info data. This can be a new file or an existing mapping file. 
        /// The mapping file can contain export.info data or not.</param>
        /// <param name="BIXfamilyMappingFile">a BIX/export.info data file te be filled (a new or existing one)</param>
        public MappingUI(RIFReader RIFFile, string BIXfamilyMappingFile)
        {
            initializingComplete = false;
            this.RIFFile = RIFFile;
            this.BIXfamilyMappingFile = BIXfamilyMappingFile;

            familyLoader = new FamilyLoader(Path.GetDirectoryName(Application.AssemblyPath));
            initializeFamilyMapData();

            InitializeComponent();

            Text = "MAP Import";
            toolStripStatusBIXFile.Text = BIXfamilyMappingFile;
            importedFamilyItemList.DataSource = RIFFile.ImpFamilyItemMapping;
            importedFamilyItemList.DisplayMember = "Name";
            importedFamilyItemList.ValueMember = "Name";
            // Expects at least one imported item, since index 0 is read here and below.
            importedFamilyItemList.SelectedItem = RIFFile.ImpFamilyItemMapping[0];

            initFamilies();

            checkFamilyControlEnablings(RIFFile.ImpFamilyItemMapping[0]);

            importInchValueCheckBox.Checked = ImportCmd.ActiveDocument.DisplayUnitSystem == DisplayUnit.IMPERIAL;

            textBoxTempY.Text = Application.TempY.ToString();
            textBoxTempX.Text = Application.TempX.ToString();

            initializingComplete = true;

            // The real first selection refresh. It runs only after initializingComplete is set,
            // because the events raised during binding were ignored.
            itemList_SelectedIndexChanged(null, null);
        }

        /// <summary>
        /// This method is a shown event handler.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        public void MappingUI_Shown(object sender, EventArgs e)
        {
            familyLoader.ShowMessages();
        }

        /// <summary>
        /// This method read the contant of an existing BIX file or create an empty one
        /// It initializes the imformation for all families found in the BIX file,
        /// using the information from export.info file if the BIX contains it, 
        /// or with the ones that are in the mapping file.
        /// 
        /// At the end the method checks all families, whether they are available in
        /// the project or not. 
        /// 
        /// </summary>
        void initializeFamilyMapData()
        {
            if (File.Exists(BIXfamilyMappingFile))
            {
                // Host face, flip and hand orientation are copied onto every imported item whose
                // name matches, ignoring case. Items not named in the file keep their current
                // values.
                RIFFile.MappingFamilyDictionary.ReadXml(BIXfamilyMappingFile);

                foreach (KeyValuePair<string, MappingFamily> kvp in RIFFile.MappingFamilyDictionary)
                {
                    List<ImpItem> itemList = RIFFile.ImpFamilyItemMapping.FindAll(delegate (ImpItem x) {
                        return x.Name.Equals(kvp.Key, StringComparison.OrdinalIgnoreCase);
                    });

                    if (itemList.Count > 0)
                    {
                        itemList.ForEach(delegate (ImpItem x) { x.HostFaceType = kvp.Value.HostFaceType; });
                        itemList.ForEach(delegate (ImpItem x) { x.Flip         = kvp.Value.Flip;         });
                        itemList.ForEach(delegate (ImpItem x) { x.HandOriented = kvp.Value.HandOriented; });
                    }
                }
            } 
            else
            {
                // An empty file is created so the path exists. Dispose releases the handle at
                // once, so later reads and writes can open it.
                File.Create(BIXfamilyMappingFile).Dispose();
            }

            // Messages collected here are shown by ShowMessages, at Shown time or after a mapping
            // file is read.
            familyLoader.CheckFamilies(RIFFile.ImpFamilyItemMapping, ImportCmd.ActiveDocument);

        }

        /// <summary>
        /// This method collects all exiting families and duct/pipe types in the current document.
        /// </summary>
        private void initFamilies()
        {
            ElementClassFilter famFilter = new ElementClassFilter(typeof(Family));
            ElementClassFilter curveFilter = new ElementClassFilter(typeof(MEPCurveType));

            List<ElementFilter> eFilters = new List<ElementFilter>();
            eFilters.Add(famFilter);
            eFilters.Add(curveFilter);

            // A single collector pass returns both loadable families and duct and pipe types. The
            // tree is rebuilt from its result.
            LogicalOrFilter orFilter = new LogicalOrFilter(eFilters);

            FilteredElementCollector collector = new FilteredElementCollector(ImportCmd.ActiveDocument);
            FilteredElementCollector typeCollector = collector.WherePasses(orFilter);
            IList<Element> existingElements = typeCollector.ToElements();

            initFamilyTree(existingElements);
        }

        /// <summary>
        /// This method applies search operations to read the selected item information 
        /// from the mapping BIX dictionary and sets the control elements values accordingly.
        /// </summary>
        /// <param name="impItem"></param>
        private void checkFamilyControlEnablings(ImpItem impItem)
        {
            flipCheckBox.Checked = impItem.Flip;
            handorientedCheckBox.Checked = impItem.HandOriented;

            // The value "MEPCurveType" in FamilySymbolName marks a duct or pipe type mapping. Such
            // a mapping has no family symbol to look up, so the lookup runs only for family
            // mappings whose symbol is still unresolved.
            if (impItem.Family != null && impItem.FamilySymbolName != null &&
                (impItem.FamilySymbolName != Constants.MEPCurveType) && (impItem.FamilySymbol == null))
            {
                RevitUtils.lookForFamilySymbol(impItem);
            }

            bool NeedsHostObject = impItem.FamilySymbol != null ? RevitUtils.elementNeedsHostObject(impItem.FamilySymbol as FamilySymbol) : false;

            ceilingBasedCheckBox.Enabled = NeedsHostObject;
            wallBasedCheckBox.Enabled = NeedsHostObject;
            mepCurveBasedCheckBox.Enabled = NeedsHostObject;

            // When no host is needed, the boxes are only disabled and keep their previous checked
            // state. The item's host face is read once: each box set raises its handler, which
            // writes the item's host face from the boxes as they are at that moment.
            if (NeedsHostObject)
            {
                HostFaceType hostFaceType = impItem.HostFaceType;
                ceilingBasedCheckBox.Checked = hostFaceType == HostFaceType.Ceiling || hostFaceType == HostFaceType.WallOrCeiling;
                wallBasedCheckBox.Checked    = hostFaceType == HostFaceType.Wall    || hostFaceType == HostFaceType.WallOrCeiling;
                mepCurveBasedCheckBox.Checked = hostFaceType == HostFaceType.MEPCurve;
            }
        }

        private void setItemLabel()
        {
            ImpItem importItem = importedFamilyItemList.SelectedItem as ImpItem;

            // Builds up to three lines: category, family or type, then symbol when one is set.
            selectedItemLabel.Text = findGroup(importItem);

            if (selectedItemLabel.Text.Length > 0)
            {
                selectedItemLabel.Text += "\n";
            }

            selectedItemLabel.Text += importItem.Family;

            if (!string.IsNullOrEmpty(importItem.FamilySymbolName))
            {
                selectedItemLabel.Text += "\n";

                selectedItemLabel.Text += importItem.FamilySymbolName;
            }

            flipCheckBox.Checked = importItem.Flip;
            handorientedCheckBox.Checked = importItem.HandOriented;

        }

        private void itemList_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (!initializingComplete)
            {
                return;
            }

            setItemNode();
            setItemLabel();

            findFamilyOrCurve(importedFamilyItemList.SelectedItem as ImpItem);
        }

        private void loadFamilyButton_Click(object sender, EventArgs e)
        {
            String familyName = "";
            Utils.GetFamilyNameFromUser("New Family", ref familyName);
            if (familyName.Length > 0)
            {
                Family family;
                // Loading a family changes the document, so it must run inside a transaction. A
                // failed load is rolled back. The tree is rebuilt either way so it matches the
                // document.
                Transaction t = new Transaction(ImportCmd.ActiveDocument, "LoadFamily");
                t.Start();
                if (ImportCmd.ActiveDocument.LoadFamily(familyName, out family))
                {
                    t.Commit();
                } 
                else
                {
                    t.RollBack();
                }
                initFamilies();
                RevitUtils.FamiliesIterator = null;
            }
        }

        private void clearButton_Click(object sender, EventArgs e)
        {
            ImpItem impItem = importedFamilyItemList.SelectedItem as ImpItem;
            impItem.FamilyDictionary.Remove(impItem.Name);
            impItem.Family = null;
            impItem.FamilySymbolName = null;
            clearMappingDimensionsGrid();
            selectedItemLabel.Text = String.Empty;
        }

        private void saveMappingsButton_Click(object sender, EventArgs e)
        {
            if (Utils.SetMappingDefinitionFileName(null, ref BIXfamilyMappingFile) == true)
            {
                // Saves only when the user confirms a file name. That file becomes the last-used
                // mapping file.
                RIFFile.MappingFamilyDictionary.WriteXml(BIXfamilyMappingFile);
                Application.SetLastUsedBIXFile(BIXfamilyMappingFile);
                toolStripStatusBIXFile.Text = BIXfamilyMappingFile;
            }
        }

        /// <summary>
        /// This method reads a user given BIX/export.info file, and updates the control information
        /// to align the imported object with the ones in current revite documemt.
        /// </summary>
        /// <param name="sender">readMappingButton object</param>
        /// <param name="e"></param>
        private void readMappingsButton_Click(object sender, EventArgs e)
        {
            if (Utils.GetMappingDefinitionFileName(null, ref BIXfamilyMappingFile) == true)
            {
                // Reloads flags from the chosen file onto the items and re-checks which families
                // exist in the project.
                initializeFamilyMapData();
                familyLoader.ShowMessages();
                toolStripStatusBIXFile.Text = BIXfamilyMappingFile;
            }
        }

        /// <summary>
        /// This method clears all dimensions for all components found in the BIX file
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void clearMappingsButton_Click(object sender, EventArgs e)
        {
            clearMappingDimensionsGrid();
            RIFFile.MappingFamilyDictionary.Clear();
            // The grid is detached before the data it shows is cleared, then every item's own
            // mapping is reset as well.
            RIFFile.ImpFamilyItemMapping.ForEach(delegate(ImpItem x) { x.Clear(); });
            mappingDimensionsGrid.Refresh();
        }

        /// <summary>
        /// This method stores the unit setting and closes the dialog box.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void okButton_Click(object sender, EventArgs e)
        {   
            Application.SetImportInchValues(importInchValueCheckBox.Checked);
            // Factor that converts imported values to feet. Inches: 24 * (1/12) = 2 ft.
            // Millimetres: 609.6 * (1/304.8) = 2 ft, since one foot is 304.8 mm.
            ImportCmd.DrawingFeetFactor = importInchValueCheckBox.Checked ? Constants.InchesToFeet : Constants.MillimetersToFeet;
            DialogResult = DialogResult.OK;
            Close();
        }

        /// <summary>
        /// Precedence: ceiling plus wall gives WallOrCeiling, then ceiling alone, then wall alone.
        /// MEPCurve is chosen only when neither wall nor ceiling is checked, and None when no box
        /// is checked. The result goes to both the item and its mapping entry.
        /// </summary>
        private void setFaceBasedType()
        {
            ImpItem impItem = importedFamilyItemList.SelectedItem as ImpItem;
            if (ceilingBasedCheckBox.Checked && wallBasedCheckBox.Checked)
            {
                impItem.HostFaceType = HostFaceType.WallOrCeiling;
            }
            else if (ceilingBasedCheckBox.Checked)
            {
                impItem.HostFaceType = HostFaceType.Ceiling;
            }
            else if (wallBasedCheckBox.Checked)
            {
                impItem.HostFaceType = HostFaceType.Wall;
            } else if (mepCurveBasedCheckBox.Checked)
            {
                impItem.HostFaceType = HostFaceType.MEPCurve;
            }
            else
            {
                impItem.HostFaceType = HostFaceType.None;
            }

            RIFFile.MappingFamilyDictionary.MappingFamily(impItem.Name).HostFaceType = impItem.HostFaceType;
        }

        /// <summary>
        /// This is an event handler to cope with host face type.
        /// For this version, Only Ceiling and Wall onse are relevant.
        /// Families which have Ceiling or Wall as host face can be wall inserts or hung from ceiling.
        /// </summary>
        /// <param name="sender">Reference to the containiner object</param>
        /// <param name="e">Reference to the application context</param>
        private void ceilingBasedCheckBox_CheckedChanged(object sender, EventArgs e)
        {
            if (ceilingBasedCheckBox.Checked)
            {
                // Ceiling and MEP curve hosting exclude each other. Clearing the MEP box raises
                // its own CheckedChanged, which calls setFaceBasedType again before this handler's
                // own call. Both calls see the final box states.
                mepCurveBasedCheckBox.Checked = false;
            }

            setFaceBasedType();
        }

        /// <summary>
        /// This is an event handler to cope with host face type.
        /// For this version, Only Ceiling and Wall onse are relevant.
        /// Families which have Ceiling or Wall as host face can be wall inserts or hung from ceiling.
        /// </summary>
        /// <param name="sender">Reference to the containiner object</param>
        /// <param name="e">Reference to the application context</param>
        private void wallBasedCheckBox_CheckedChanged(object sender, EventArgs e)
        {
            if (wallBasedCheckBox.Checked)
            {
                mepCurveBasedCheckBox.Checked = false;
            }

            setFaceBasedType();
        }

        private void mepCurveBasedCheckBox_CheckedChanged(object sender, EventArgs e)
        {
            // MEP curve hosting excludes wall and ceiling hosting. Unchecking those boxes
            // re-enters their handlers, which recompute HostFaceType from the boxes as they are at
            // that moment.
            if (mepCurveBasedCheckBox.Checked)
            {
                wallBasedCheckBox.Checked = false;
                ceilingBasedCheckBox.Checked = false;
            }

            setFaceBasedType();
        }

        private void textBoxTempY_Leave(object sender, EventArgs e)
        {
            double value;
            // Text that does not parse in the current culture is ignored, and the previous value
            // stays in effect.
            if (double.TryParse(textBoxTempY.Text, out value))
            {
                Application.TempY = value;
            }
        }

        private void textBoxTempX_Leave(object sender, EventArgs e)
        {
            double value;
            if (double.TryParse(textBoxTempX.Text, out value))
            {
                Application.TempX = value;
            }
        }

        private void flipCheckBox_CheckedChanged(object sender, EventArgs e)
        {
            ImpItem impItem = importedFamilyItemList.SelectedItem as ImpItem;
            // This guard skips the write when code set the box to the item's own value, as
            // setItemLabel and checkFamilyControlEnablings do on every selection change. Only a
            // real user change reaches the mapping dictionary.
            if (impItem.Flip != flipCheckBox.Checked)
            {
                impItem.Flip = flipCheckBox.Checked;
                RIFFile.MappingFamilyDictionary[impItem.Name].Flip = impItem.Flip;
            }
        }

        private void handorientedCheckBox_CheckedChanged(object sender, EventArgs e)
        {
            ImpItem impItem = importedFamilyItemList.SelectedItem as ImpItem;
            // Same guard as for Flip. Setting the box from the item's value does not write back to
            // the dictionary.
            if (impItem.HandOriented != handorientedCheckBox.Checked)
            {
                impItem.HandOriented = handorientedCheckBox.Checked;
                RIFFile.MappingFamilyDictionary[impItem.Name].HandOriented = impItem.HandOriented;
            }
        }

        private void btnSystemMapping_Click(object sender, EventArgs e)
        {
            ImportCmd.ImpServiceSystem.setRevitSystemTypes();
            frmSystemMapping systemMappingDialog = new frmSystemMapping();
            systemMappingDialog.ShowDialog();
        }

        #region Dimension Mapping Grid Methods 

        /// <summary>
        /// This method clears the dimension mapping datagrid on UI en each family selection change
        /// </summary>
        private void clearMappingDimensionsGrid()
        {
            mappingDimensionsGrid.DataSource = null;
        }

        /// <summary>
        /// This method is called from each loadItem call via event handling. It refills of dimension-mapping-grid data source depending on the 
        /// loaded family, which undergo a paramater search and creates the initial set of paramters for a new loaded family.
        /// Afterwards grab the value set from Revit Api and update the DataBinding with the new Item set.
        /// </summary>
        /// <param name="element">A Revit element which is actually loaded in the UI, taken from the user selection a specific item</param>
        /// <param name="mappingDimensions">A list of mapped dimensions fo the given element</param>
        /// <param name="impDimensions">The values a the given dimensions</param>
        private void UpdateDimensions(Element element, ref MappingDimensions mappingDimensions, List<ImpDimension> impDimensions)
        {
            // Clear first, so a null mapping or an element that is neither a family nor a curve
            // type leaves an empty grid, not the previous item's rows.
            clearMappingDimensionsGrid();

            if (mappingDimensions == null)
            {
                return;
            }

            Family selectedFamily = element as Family;
            MEPCurveType selectedCurve = element as MEPCurveType;

            // An empty mapping list is filled from the element's Revit parameters. Curve types and
            // families use different lookups. A list that already has entries is kept as is.
            if (mappingDimensions.Count == 0)
            {
                if (selectedCurve != null)
                {
                    RevitUtils.lookForMEPCurveParameters(selectedCurve, mappingDimensions);
                }
                else
                {
                    RevitUtils.lookForFamilyParameters(selectedFamily, mappingDimensions);
                }
            }

            if (selectedCurve == null && selectedFamily == null)
            {
                return;
            }

            foreach (MappingDimension mappingDimension in mappingDimensions)
            {
                // set a default, if there is no match for already mapped dimension
                if (mappingDimension.DimTypeItem == DimType.Dimension)
                {
                    bool found = false;
                    foreach (ImpDimension impDimension in impDimensions)
                    {
                        if (mappingDimension.ImpDimName == impDimension.Name)
                        {
                            found = true;
                            break;
                        }
                    }

                    if (!found)
                    {
                        // A Dimension mapping whose import name no longer exists among the item's
                        // dimensions falls back to the first import dimension. This expects the
                        // item to have at least one dimension.
                        mappingDimension.ImpDimName = impDimensions[0].Name;
                    }
                }
                else
                {
                    // Only Constant mappings pass their ConstValue. Every other non-Dimension type
                    // passes NaN.
                    DimMappingUI.CheckDimensions(impDimensions, mappingDimension.ImpDimName, mappingDimension.DimTypeItem == DimType.Constant ? mappingDimension.ConstValue : Double.NaN);
                }
            }

            DimMappingUI.SetGridDataSources(mappingDimensions, impDimensions,
                           mappingDimensionsGrid, revitDimensionColumn, dimensionMapTypeColumn, impDimensionColumn);
        }

        private void buttonDimMappingUI_Click(object sender, EventArgs e)
        {
            ImpItem importItem = importedFamilyItemList.SelectedItem as ImpItem;

            Element selectedFamily;
            MappingFamily family;

            findFamilyOrCurve(importItem, out selectedFamily, out family);
            if (selectedFamily != null && family != null)
            {
                MappingDimensions mappingDimensions = family.ItemDimensionMappings;
                // The mapping list is passed by reference to the editor. The grid is rebuilt after
                // the dialog closes, whatever its result.
                DimMappingUI dm = new DimMappingUI(ref mappingDimensions, importItem.ItemDimensions);
                dm.ShowDialog();
                UpdateDimensions(selectedFamily, ref mappingDimensions, importItem.ItemDimensions);
            }
        }

        private void dimensionGrid_DataError(object sender, DataGridViewDataErrorEventArgs e)
        {
            DimMappingUI.dimensionGrid_DataError(sender, e);
        }

        private void mappingDimensionsGrid_EditingControlShowing(object sender, DataGridViewEditingControlShowingEventArgs e)
        {
            DimMappingUI.MappingDimensionsGrid_EditingControlShowing(mappingDimensionsGrid, impDimensionColumn, e);
        }

        private void mappingDimensionsGrid_CellValidating(object sender, DataGridViewCellValidatingEventArgs e)
        {
            DimMappingUI.MappingDimensionsGrid_CellValidating(mappingDimensionsGrid, impDimensionColumn, e);
        }

        private void mappingDimensionsGrid_CellEnter(object sender, DataGridViewCellEventArgs e)
        {
            DimMappingUI.MappingDimensionsGrid_CellEnter(sender, e);
        }

        private void mappingDimensionsGrid_CellLeave(object sender, DataGridViewCellEventArgs e)
        {
            DimMappingUI.MappingDimensionsGrid_CellLeave(sender, e);
        }

        private void mappingDimensionsGrid_CellValidated(object sender, DataGridViewCellEventArgs e)
        {
            DimMappingUI.MappingDimensionsGrid_CellValidated(mappingDimensionsGrid, impDimensionColumn, e);
        }

        #endregion

        /// <summary>
        /// This method builds a regex pattern from the families that are excluded from the tree
        /// </summary>
        private void initExcludeFamilies()
        {
            ExcludeFamilies excludeFamiles = new ExcludeFamilies(Path.GetDirectoryName(Application.AssemblyPath));
            ExcludeFamilies.Deserialize(ref excludeFamiles);
            if (excludeFamiles.Families != null)
            {
                // construct a regex pattern from the excluded families
                foreach (string s in excludeFamiles.Families)
                {
                    // Concatenating onto a null string works in C#. For example, entries "A" and
                    // "B" give "A|B|", and the trim makes it "A|B".
                    excludeFamilyPattern += s;
                    excludeFamilyPattern += "|";
                }
                excludeFamilyPattern = excludeFamilyPattern.Trim(new char[] { '|' } );
            }
        }

        private void initFamilyTree(IList<Element> existingElements)
        {
            initExcludeFamilies();

            elementDictionary = new Dictionary<string, List<Element>>();

            foreach (Element element in existingElements)
            {
                string elementName = element.Name;

                string groupName = null;

                Family family = element as Family;
                MEPCurveType curve = element as MEPCurveType;

                if (family != null)
                {
                    groupName = family.FamilyCategory.Name;
                }
                else if (curve != null)
                {
                    groupName = curve.Category.Name;
                }

                // Elements that are neither a Family nor an MEPCurveType get no group and are left
                // out of the tree.
                if (groupName != null)
                {
                    // The pattern is matched against the category name, not the element name.
                    // IsMatch is unanchored, so an entry matches anywhere in the name: "Duct"
                    // would also drop "Duct Fittings". A null or empty pattern excludes nothing.
                    if (string.IsNullOrEmpty(excludeFamilyPattern) || 
                        !new System.Text.RegularExpressions.Regex(excludeFamilyPattern).IsMatch(groupName))
                    {
                        List<Element> elementList = null;
                        if (elementDictionary.TryGetValue(groupName, out elementList))
                        {
                            elementList.Add(element);
                        }
                        else
                        {
                            elementDictionary[groupName] = new List<Element>() { element };
                        }
                    }
                }
            }
            populateTree();
        }

        /// <summary>
        /// This method expects a TreeView node and a text. If the text of the node equals this text, 
        /// the method sets result as the node, otherwise search's through the node's child set recursively. 
        /// </summary>
        /// <param name="node">an aribtrary TreeView node to be checked on the text content</param>
        /// <param name="text">a text to compare with the node's text content</param>
        /// <param name="resultNode">an out parameter that returns the node found</param>
        /// <returns></returns>
        private bool searchNode(TreeNode node, string text, ref TreeNode resultNode)
        {
            // Depth-first and pre-order, case-insensitive in the current culture. The first
            // matching node wins, including the start node itself.
            if (node.Text.Equals(text, StringComparison.CurrentCultureIgnoreCase))
            {
                resultNode = node;
                return true;
            }

            foreach (TreeNode childNode in node.Nodes)
            {
                if (searchNode(childNode, text, ref resultNode))
                {
                    return true;
                }
            }
            return false;
        }

        private void setItemNode(ImpItem impItem)
        {
            if (treeViewFamilies.Nodes != null && impItem.FamilySymbolName != null)
            {
                string groupName = null;
                if (!impItem.FamilySymbolName.Equals(Constants.MEPCurveType))
                {
                    groupName = impItem.Family;
                }
                else if (impItem.Shape != (ConnectorProfileType)(-1))
                {
                    groupName = impItem.Shape.ToString();
                }
                if (groupName != null)
                {
                    foreach (TreeNode node in treeViewFamilies.Nodes)
                    {
                        TreeNode groupNode = null;
                        if (searchNode(node, groupName, ref groupNode))
                        {
                            treeViewFamilies.Focus();

                            TreeNode treeNode = null;

                            // The second search runs inside the group found. A family mapping
                            // looks for the symbol name under its family node. A curve mapping
                            // looks for the type name under its shape node. The first hit is
                            // selected, and the search stops.
                            groupName = impItem.FamilySymbolName.Equals(Constants.MEPCurveType) ? impItem.Family : impItem.FamilySymbolName;

                            if (searchNode(groupNode, groupName, ref treeNode))
                            {
                                treeNode.Expand();
                                treeViewFamilies.SelectedNode = treeNode;
                                return;
                            }
                        }
                    }
                }
            }
        }

        private void setItemNode()
        {
            ImpItem impItem = importedFamilyItemList.SelectedItem as ImpItem;
            setItemNode(impItem);
        }

        /// <summary>
        /// This method populates the family-tree
        /// </summary>
        private void populateTree()
        {
            // Categories are added in sorted order. Each family node holds its symbols, and every
            // node that maps to something carries its element in Tag.
            treeViewFamilies.Nodes.Clear();
            List<string> grp = new List<string>(elementDictionary.Keys);
            grp.Sort();

            foreach (string s in grp)
            {
                TreeNode groupNode = new TreeNode(s);
                treeViewFamilies.Nodes.Add(groupNode);

                foreach (Element element in elementDictionary[s])
                {
                    Family family = element as Family;
                    if (family != null)
                    {
                        TreeNode familyNode = new TreeNode(element.Name);
                        familyNode.Tag = element;
                        groupNode.Nodes.Add(familyNode);

                        foreach (ElementId elementId in family.GetFamilySymbolIds())
                        {
                            FamilySymbol symbol = ImportCmd.ActiveDocument.GetElement(elementId) as FamilySymbol;
                            TreeNode symbolNode = new TreeNode(symbol.Name);
                            symbolNode.Tag = symbol;
                            familyNode.Nodes.Add(symbolNode);
                        }
                    }
                    else
                    {
                        // Duct and flex duct types with a known shape go under a per-shape node
                        // inside their category. The shape node is created the first time that
                        // shape appears. All other curve types, and duct types whose shape is not
                        // found, fall through to the block below.
                        if (element as Autodesk.Revit.DB.Mechanical.DuctType != null ||
                            element as Autodesk.Revit.DB.Mechanical.FlexDuctType != null)
                        {
                            ConnectorProfileType shape;
                            if (RevitUtils.GetMEPCurveTypeShape(element as MEPCurveType, out shape))
                            {
                                TreeNode shapeNode = null;
                                if (!searchNode(groupNode, shape.ToString(), ref shapeNode))
                                {
                                    shapeNode = new TreeNode(shape.ToString());
                                    groupNode.Nodes.Add(shapeNode);
                                }
                                TreeNode elementNode = new TreeNode(element.Name);
                                elementNode.Tag = element;
                                shapeNode.Nodes.Add(elementNode);
                                // Skips the plain placement below, so each element appears once.
                                continue;

                            }
                        }
                        {
                            TreeNode elementNode = new TreeNode(element.Name);
                            elementNode.Tag = element;
                            groupNode.Nodes.Add(elementNode);
                        }
                    }
                }
            }
        }

        private string findGroup(ImpItem item)
        {
            foreach (KeyValuePair<string, List<Element>> kvp in elementDictionary)
            {
                foreach (Element e in kvp.Value)
                {
                    // Returns the first category that holds an element with the item's family
                    // name, or an empty string. setItemLabel then omits the group line.
                    if (e.Name.Equals(item.Family, StringComparison.CurrentCultureIgnoreCase))
                    {
                        return kvp.Key;
                    }
                }
            }

            return string.Empty;
        }

        private void findFamilyOrCurve()
        {
            findFamilyOrCurve(importedFamilyItemList.SelectedItem as ImpItem);
        }

        private void findFamilyOrCurve(ImpItem selectedItem)
        {
            // Items not yet mapped leave the grid and host controls untouched.
            if (selectedItem.Family == null)
            {
                return;
            }

            Element selectedFamily;
            MappingFamily family;

            findFamilyOrCurve(selectedItem, out selectedFamily, out family);
        }
        private void findFamilyOrCurve(ImpItem selectedItem, out Element selectedElement, out MappingFamily family)
        {
            selectedElement = null;
            family = null;

            if (elementDictionary == null || !initializingComplete)
            {
                return;
            }

            foreach (KeyValuePair<string, List<Element>> kvp in elementDictionary)
            {
                foreach (Element element in kvp.Value)
                {
                    // No break, so if the name occurs in several categories, the last element
                    // enumerated is used. This differs from findGroup, which takes the first.
                    if (element.Name.Equals(selectedItem.Family, StringComparison.CurrentCultureIgnoreCase))
                    {
                        selectedElement = element;
                    }
                }
            }

            if (selectedElement != null)
            {
                family = RIFFile.MappingFamilyDictionary.MappingFamily(selectedItem.Name);

                MappingDimensions mappingDimensions = family.ItemDimensionMappings;
                UpdateDimensions(selectedElement, ref mappingDimensions, selectedItem.ItemDimensions);

            }
            else
            {
                // clear old data
                clearMappingDimensionsGrid();
            }
            checkFamilyControlEnablings(selectedItem);
        }

        private void setFamilyItemMapping(Family family, FamilySymbol symbol)
        {
            ImpItem importItem = importedFamilyItemList.SelectedItem as ImpItem;

            if (importItem.Family != null && 
                importItem.FamilySymbolName != null && 
                importItem.Family.Equals(family.Name, StringComparison.CurrentCultureIgnoreCase) && 
                importItem.FamilySymbolName.Equals(symbol.Name, StringComparison.CurrentCultureIgnoreCase))
            {
                return;
            }

            // Reached only when the family or symbol differs from the current mapping. The early
            // return above keeps an unchanged mapping's host face and dimensions. A new choice
            // resets hosting and empties the dimension list, so UpdateDimensions rebuilds it from
            // the new family's parameters.
            importItem.Family = family.Name;
            importItem.FamilySymbol = symbol;
            importItem.HostFaceType = HostFaceType.None;

            MappingDimensions mappingDimensions = RIFFile.MappingFamilyDictionary.DimensionMappings(importItem.Name, family.Name, symbol.Name);

            mappingDimensions.Clear();
            UpdateDimensions(family, ref mappingDimensions, importItem.ItemDimensions);

            setItemLabel();

        }

        private void setMEPCurveItemMapping(MEPCurveType curve)
        {
            ImpItem importItem = importedFamilyItemList.SelectedItem as ImpItem;

            if (importItem.Family != null && 
                importItem.FamilySymbolName != null && 
                importItem.Family.Equals(curve.Name, StringComparison.CurrentCultureIgnoreCase))
            {
                return;
            }

            // For a curve type, only the type name is compared and stored. "MEPCurveType" in the
            // symbol slot marks the mapping as a duct or pipe type.
            importItem.Family = curve.Name;
            importItem.FamilySymbol = null;
            importItem.HostFaceType = HostFaceType.None;

            MappingDimensions mappingDimensions = RIFFile.MappingFamilyDictionary.DimensionMappings(importItem.Name, curve.Name, Constants.MEPCurveType);

            mappingDimensions.Clear();
            UpdateDimensions(curve, ref mappingDimensions, importItem.ItemDimensions);

            setItemLabel();

        }


        private void treeViewFamilies_DoubleClick(object sender, EventArgs e)
        {
            TreeNode treeNode = treeViewFamilies.SelectedNode;
            // Only leaf nodes map an item. Group, family and shape nodes have children and are
            // ignored.
            if (treeNode != null && treeNode.Nodes.Count == 0)
            {
                Element element = treeNode.Tag as Element;
                if (element != null)
                {
                    if (element is FamilySymbol)
                    {
                        // Relies on the tree layout built in populateTree: a symbol node's parent
                        // node is tagged with its Family.
                        Family family = treeNode.Parent.Tag as Family;
                        setFamilyItemMapping(family, element as FamilySymbol);
                    } 
                    else if (element is MEPCurveType)
                    {
                        setMEPCurveItemMapping(element as MEPCurveType);
                    }   
                }
            }
        }
    }
}
