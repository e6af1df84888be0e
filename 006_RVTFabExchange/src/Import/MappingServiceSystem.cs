using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Windows.Forms;

using Autodesk.Revit.DB;
using Autodesk.Revit.DB.Mechanical;
using Autodesk.Revit.DB.Plumbing;
using Autodesk.Revit.DB.Electrical;

using RVTFabExchange;

namespace RVTFabExchange.Import
{

    /// <summary>
    /// Maps fabrication service names to Revit MEP system types and then applies those types to the
    /// imported elements.
    /// </summary>
    public class MappingServiceSystem
    {

        #region Properties

        public List<string> lstFabServiceNames { get; set; }

        /// <summary>
        /// Pairs of (ElementId integer, name) for each MEP system type in the active document.
        /// </summary>
        public List<KeyValuePair<int, String>> lstRevitSystemTypes { get; set; }

        /// <summary>
        /// Pairs of (system type id, fabrication service name) chosen by the user.
        /// </summary>
        public List<KeyValuePair<int, String>> lstSystemMappings { get; set; }

        /// <summary>
        /// Pairs of (element id, system type id) waiting to be applied by applySystemToElements.
        /// </summary>
        public List<KeyValuePair<ElementId, ElementId>> lstElementToSystem { get; set; }

        #endregion
        public MappingServiceSystem()
        {
            lstFabServiceNames = new List<string>();

            lstRevitSystemTypes = new List<KeyValuePair<int, string>>();

            lstSystemMappings = new List<KeyValuePair<int, string>>();

            lstElementToSystem = new List<KeyValuePair<ElementId, ElementId>>();
        }

        #region class functions

        public void addFABentry(String fabServiceName)
        {
            // Check if fabservice name already exists

            // only add entry if it does not exist already

            if (!lstFabServiceNames.Contains(fabServiceName))
            {
                lstFabServiceNames.Add(fabServiceName);
            }
        }
        public void setRevitSystemTypes()
        {
            // Get Revit systems from Revit

            ElementClassFilter systemTypeFilter = new ElementClassFilter(typeof(MEPSystemType));

            Document doc = ImportCmd.ActiveDocument;


            // Duplicate (id, name) pairs are skipped in addRevitSystemEntry.
            foreach (Element systemTypeElement in RevitUtils.genericElementLookup(systemTypeFilter, doc))
            {
                addRevitSystemEntry(systemTypeElement);
            }

        }

        private void addRevitSystemEntry(Element systemTypeElement)
        {

            // Guard against null element

            if (!checkForNullElement(systemTypeElement))
            {
                // Get id
                Int32 systemTypeElementId = systemTypeElement.Id.IntegerValue;

                // Get name
                String systemTypeElementName = systemTypeElement.Name;

                KeyValuePair<Int32, String> kvpRevitSystemEntry = new KeyValuePair<int, string>(systemTypeElementId, systemTypeElementName);


                // only add entry if it does not exist already

                if (!lstRevitSystemTypes.Contains(kvpRevitSystemEntry))
                {
                    lstRevitSystemTypes.Add(kvpRevitSystemEntry);
                }


            }
        }
        public void applyMappingToList(KeyValuePair<Int32, String> kvpMappingEntry)
        {
            // only add entry if it does not exist already

            if (!lstSystemMappings.Contains(kvpMappingEntry))
            {
                // Only exact (id, name) duplicates are skipped; the same service mapped to two ids
                // is stored twice and the first one wins in getRevitSystemTypeId.
                lstSystemMappings.Add(kvpMappingEntry);
            }
        }
        public void addElementToFinalMapping(Element element, String fabServiceName)
        {
            // guard against null element

            if (!checkForNullElement(element))
            {

                // First build the entry so that we can compare

                // Get element id

                ElementId elementid = element.Id;

                // The system type is resolved now, so mappings added later do not affect elements
                // already added.
                ElementId revitSystemTypeId = getRevitSystemTypeId(fabServiceName);

                // build KeyValuePair from elementid and revitSystemId... do not use a string conversion, element id is static, associate with id only


                KeyValuePair<ElementId, ElementId> kvpEntry = new KeyValuePair<ElementId, ElementId>(elementid, revitSystemTypeId);


                // only add entry if it does not exist already

                if (!lstElementToSystem.Contains(kvpEntry))
                {
                    lstElementToSystem.Add(kvpEntry);
                }

            }
        }
        private ElementId getRevitSystemTypeId(String fabServiceName)
        {


            // An unmapped service gives default(KeyValuePair), with a null name, so the element is
            // assigned the invalid id and keeps its system type.
            KeyValuePair<Int32, String> mapping = lstSystemMappings.Find(item => item.Value == fabServiceName);

            return mapping.Value == null ? ElementId.InvalidElementId : new ElementId(mapping.Key);
        }

        private Boolean checkForNullElement(Element systemTypeElement)
        {

            Boolean isNullElement = false;

            if (systemTypeElement == null)
            {
                isNullElement = true;
            }

            return isNullElement;
        }

        /// <summary>
        /// lstElementToSystem is not cleared here.
        /// </summary>
        public void clear()
        {
            lstFabServiceNames.Clear();

            lstRevitSystemTypes.Clear();

            lstSystemMappings.Clear();
        }

        /// <summary>
        /// Must run inside an open transaction on ImportCmd.ActiveDocument, since it sets
        /// parameters.
        /// </summary>
        public void applySystemToElements()
        {

            foreach (KeyValuePair<ElementId, ElementId> kvp in lstElementToSystem)
            {

                // find parameter

                Parameter sysParameter = null;

                // Get value and element

                ElementId value = kvp.Value;

                ElementId id = kvp.Key;

                // Get element
                Element elem = ImportCmd.ActiveDocument.GetElement(id);

                // Check if it is a mep curve or familyinstance
                if (elem is MEPCurve)
                {
                    // Get MEP Type of instance
                    ElementId mepTypeId = elem.GetTypeId();

                    // Direct cast; an MEPCurve whose type is not an MEPCurveType would throw here.
                    MEPCurveType mepType = (MEPCurveType)ImportCmd.ActiveDocument.GetElement(mepTypeId);

                    if (mepType is DuctType)
                    {
                        // The built-in parameter is chosen by the curve type; flex ducts and
                        // unmatched types get no parameter and are skipped.
                        sysParameter = elem.get_Parameter((BuiltInParameter)(-1140333));
                    }
                    else if (mepType is PipeType)
                    {
                        sysParameter = elem.get_Parameter((BuiltInParameter)(-1140334));
                    }
                    else if (mepType is FlexDuctType)
                    {
                        // flex ducts keep their system type
                    }
                    else if (mepType is CableTrayType)
                    {
                        sysParameter = elem.get_Parameter((BuiltInParameter)(-1133413));
                    }
                }
                else if (elem is FamilyInstance)
                {
                    // Every family instance uses the same parameter; instances without it return
                    // null and are skipped.
                    sysParameter = elem.get_Parameter((BuiltInParameter)(-1133408));
                }

                // Set parameter if systemtype is applicable and the service is mapped
                if (sysParameter != null && value != ElementId.InvalidElementId)
                {
                    sysParameter.Set(value);
                }
            }
        }

        private void GetElementParameterInformation(Document document, Element element)
        {
            // Get parameters and info
            StringBuilder message = new StringBuilder();

            foreach (Parameter param in element.Parameters)
            {
                message.AppendLine(GetParameterInformation(param, document));
            }

            MessageBox.Show(message.ToString(), "Revit", MessageBoxButtons.OK);
        }

        private string GetParameterInformation(Parameter para, Document document)
        {
            // "\\t" adds the two characters backslash and t, not a tab.
            string defName = para.Definition.Name + "\\t";

            // Determine the parameter type and get the value:

            switch (para.StorageType)
            {
                case StorageType.Double:
                    defName += " : " + para.AsValueString() + " Storage: Double";
                    break;

                case StorageType.ElementId:

                    //
                    // determine what type of Element this ID points to,
                    // process accordingly:
                    //

                    ElementId idVal = para.AsElementId();

                    // Negative ids cannot be looked up as elements, so the number itself is shown.
                    if (idVal.IntegerValue >= 0)
                    {
                        defName += " : " + document.GetElement(idVal).Name + "Storage: Elementid";
                    }
                    else
                    {
                        defName += " : " + idVal.IntegerValue.ToString() + "Storage: Elementid";
                    }

                    break;

                case StorageType.Integer:

                    //
                    // Integer or True/False?
                    //

                    if (ParameterType.YesNo == para.Definition.ParameterType)
                    {
                        if (0 == para.AsInteger())
                            defName += " : False Storage: Int";
                        else
                            defName += " : TrueStorage: Int";
                    }
                    else
                    {
                        defName += " : " + para.AsInteger().ToString() + " Storage: Int";
                    }
                    break;

                case StorageType.String:

                    defName += " : " + para.AsString() + " Storage: String";
                    break;

                case StorageType.None:
                default:
                    // Replaces the whole text, including the parameter name.
                    defName = "Unexposed parameter.";
                    break;
            }
            return defName;
        }
        #endregion

    }
}
