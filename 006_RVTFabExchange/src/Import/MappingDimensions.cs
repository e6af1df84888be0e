/*
 * Holds the parameter mappings of one item and reads or writes them as revit_parameter children
 * under a revit_parameters element of that item in a bXML tree. ReadXml replaces the list from the
 * tree, and WriteXml appends the current list. The map type decides whether the item_name
 * attribute, the const_value attribute or a formula carries the item side.
 */
using bXMLManaged;
using System;
using System.Collections.Generic;


namespace RVTFabExchange.Import
{
    public class MappingDimensions : List<MappingDimension>
    {
        #region Xml
        public enum XmlTags
        {
            /// <summary>
            /// Numbering starts at 8 so these ids follow the family dictionary tags 0 to 7 on the
            /// shared wrapper; NO_OF_TAGS then comes out as 13, the tag count the wrapper is
            /// created with.
            /// </summary>
            SLX_REVITPARAMETERS = 8,
            SLX_REVITPARAMETER,
            SLX_ITEMNAME,
            SLX_MAPTYPE,
            SLX_CONSTVALUE,
            NO_OF_TAGS
        }

        public static void InitTagArray(bXMLWrapper bXMLWriter)
        {
            bXMLWriter.AddTag((int)XmlTags.SLX_REVITPARAMETERS, "revit_parameters");
            bXMLWriter.AddTag((int)XmlTags.SLX_REVITPARAMETER, "revit_parameter");
            bXMLWriter.AddTag((int)XmlTags.SLX_ITEMNAME, "item_name");
            bXMLWriter.AddTag((int)XmlTags.SLX_MAPTYPE, "map_type");
            bXMLWriter.AddTag((int)XmlTags.SLX_CONSTVALUE, "const_value");
        }
        public void ReadXml(bXMLWrapper bXMLReader, IntPtr item_xml)
        {
            // Starts from an empty list, so mappings that are not in the tree are dropped.
            Clear();
            IntPtr parameters = bXMLReader.GetChildByTag(item_xml, (int)XmlTags.SLX_REVITPARAMETERS);
            if (parameters != IntPtr.Zero)
            {
                bXMLReader.Lock(parameters);
                int count = bXMLReader.ChildCount(parameters);
                for (int index = 0; index < count; index++)
                {
                    IntPtr mapping = bXMLReader.GetChildByIndex(parameters, index);
                    bXMLReader.Lock(mapping);

                    string revitDimName = (bXMLReader.GetTextData(mapping));
                    string impDimName = bXMLReader.GetTextAttribute(mapping, (int)XmlTags.SLX_ITEMNAME);
                    string mapTypeText = bXMLReader.GetTextAttribute(mapping, (int)XmlTags.SLX_MAPTYPE);
                    // Only a repeat of the same Revit name within this element is found here; the
                    // repeat reuses the earlier entry, so the last one read wins.
                    MappingDimension dim = this.Find(x => x.RevitDimName == revitDimName);
                    if (dim != null)
                    {
                        dim.ImpDimName = ImpDimension.NotApplicable;
                    }
                    else
                    {
                        dim = new MappingDimension(revitDimName, ImpDimension.NotApplicable);
                        this.Add(dim);
                    }
                    dim.DimTypeItem = Constants.DimTypes.GetType(mapTypeText);
                    // For a constant the const_value attribute is used. If it gives NaN, the
                    // item_name text is parsed instead, e.g. "2.5" gives 2.5, and ImpDimName
                    // becomes the text of the value. Any exception turns the mapping back into an
                    // unmapped dimension.
                    if (dim.DimTypeItem == DimType.Constant)
                    {
                        try
                        {
                            dim.ConstValue = bXMLReader.GetRealAttribute(mapping, (int)XmlTags.SLX_CONSTVALUE);
                            if (double.IsNaN(dim.ConstValue))
                            {
                                dim.ConstValue = Convert.ToDouble(impDimName);
                            }
                            impDimName = dim.ConstValue.ToString();
                        }
                        catch
                        {
                            dim.DimTypeItem = DimType.Dimension; // switch back to dimension
                            dim.ConstValue = double.NaN;
                            impDimName = ImpDimension.NotApplicable;
                        }
                    }
                    else if (dim.DimTypeItem == DimType.Calculation)
                    {
                        // A formula is kept both as Formula and as ImpDimName.
                        dim.Formula = impDimName;
                    }
                    dim.ImpDimName = impDimName;
                    bXMLReader.Unlock(mapping, false);
                }
                bXMLReader.Unlock(parameters, false);
            }
        }
        public void WriteXml(bXMLWrapper bXMLWriter, IntPtr slx_item)
        {
            IntPtr parameters = bXMLWriter.AddChildElement(slx_item, (int)XmlTags.SLX_REVITPARAMETERS);
            foreach (MappingDimension dim in this)
            {
                IntPtr m = bXMLWriter.AddChildElement(parameters, (int)XmlTags.SLX_REVITPARAMETER);
                bXMLWriter.SetText(m, dim.RevitDimName);
                bXMLWriter.SetTextAttribute(m, (int)XmlTags.SLX_MAPTYPE, dim.DimTypeItem.ToString());
                // Constants are written only as const_value and formulas as item_name, which is
                // where ReadXml reads them back from; an empty item name is written as the n/a
                // marker.
                if (dim.DimTypeItem == DimType.Constant)
                {
                    bXMLWriter.SetRealAttribute(m, (int)XmlTags.SLX_CONSTVALUE, dim.ConstValue);
                }
                else if (dim.DimTypeItem == DimType.Calculation && dim.Formula != null)
                {
                    bXMLWriter.SetTextAttribute(m, (int)XmlTags.SLX_ITEMNAME, dim.Formula);
                }
                else
                {
                    bXMLWriter.SetTextAttribute(m, (int)XmlTags.SLX_ITEMNAME, dim.ImpDimName == String.Empty ? ImpDimension.NotApplicable : dim.ImpDimName);
                }
            }
        }
        #endregion
    }
}
