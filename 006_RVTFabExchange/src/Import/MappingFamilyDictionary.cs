/*
 * A dictionary from imported item name to its family mapping, with get-or-create access and a
 * round trip to a binary bXML file. DimensionMappings hands out an item's parameter mappings and
 * discards them when the family or type changes. ReadXml merges entries from a file and WriteXml
 * writes each entry that names a family, together with its MappingDimensions children. Both
 * register the tags of both classes on one wrapper.
 */
using bXMLManaged;
using System;
using System.Collections.Generic;


namespace RVTFabExchange.Import
{
    public class MappingFamilyDictionary : Dictionary<string, MappingFamily>
    {
        /// <summary>
        /// Returns the existing entry or adds a fresh default one, so a lookup never fails for a
        /// new name.
        /// </summary>
        public MappingFamily MappingFamily(string impItemName)
        {
            MappingFamily mf;
            if (!this.TryGetValue(impItemName, out mf))
            {
                mf = new MappingFamily();
                this.Add(impItemName, mf);
            }
            return mf;
        }

        /// <summary>
        /// Example: an entry for "Elbow"/"Standard" that is called with "Elbow"/"Long" has its
        /// mappings cleared and its host face type reset; the same names leave both intact.
        /// </summary>
        public MappingDimensions DimensionMappings(string impItemName, string familyName, string familyType)
        {
            MappingFamily mf = MappingFamily(impItemName);

            bool NeedsReset = !(mf.FamilyName == familyName);
            mf.FamilyName = familyName;

            NeedsReset = NeedsReset || !(mf.FamilyType == familyType);
            mf.FamilyType = familyType;

            if (NeedsReset)
            {
                mf.ItemDimensionMappings.Clear();
                mf.HostFaceType = HostFaceType.None;
            }
            return mf.ItemDimensionMappings;
        }

        public MappingDimensions DimensionMappings(string itemName)
        {
            return MappingFamily(itemName).ItemDimensionMappings;
        }

        /// <summary>
        /// Declared with new, so it runs only through a MappingFamilyDictionary reference; it nulls
        /// each entry's mapping list before removing all entries.
        /// </summary>
        public new void Clear()
        {
            foreach (var item in this)
            {
                item.Value.ItemDimensionMappings = null;
            }
            base.Clear();
        }

        #region Xml
        public enum XmlTags
        {
            SLX_DOC = 0,
            SLX_ITEMS,
            SLX_ITEM,
            SLX_REVITFAMILYNAME,
            SLX_REVITFAMILYTYPE,
            SLX_REVITHOSTFACETYPE,
            SLX_REVITFLIP,
            SLX_REVITHANDORIENTED,
            NO_OF_TAGS
        }

        public static void InitTagArray(bXMLWrapper bXMLWriter)
        {
            bXMLWriter.AddTag((int)XmlTags.SLX_DOC, "doc");
            bXMLWriter.AddTag((int)XmlTags.SLX_ITEMS, "items");
            bXMLWriter.AddTag((int)XmlTags.SLX_ITEM, "item");
            bXMLWriter.AddTag((int)XmlTags.SLX_REVITFAMILYNAME, "revit_family_name");
            bXMLWriter.AddTag((int)XmlTags.SLX_REVITFAMILYTYPE, "revit_family_type");
            bXMLWriter.AddTag((int)XmlTags.SLX_REVITHOSTFACETYPE, "host_face_type");
            bXMLWriter.AddTag((int)XmlTags.SLX_REVITFLIP, "revit_flip");
            bXMLWriter.AddTag((int)XmlTags.SLX_REVITHANDORIENTED, "revit_handoriented");
            MappingDimensions.InitTagArray(bXMLWriter);
        }

        public void ReadXml(String fileName)
        {
            // The tag count comes from MappingDimensions because its NO_OF_TAGS, 13, covers both
            // tag sets, while this enum's count is only 8.
            bXMLWrapper bXMLReader = new bXMLWrapper(fileName, (int)MappingDimensions.XmlTags.NO_OF_TAGS);
            bXMLReader.bXMLFile_ReadBinary();
            InitTagArray(bXMLReader);
            IntPtr doc = bXMLReader.RootElement();
            if (doc != IntPtr.Zero)
            {
                bXMLReader.Lock(doc);
                IntPtr items = bXMLReader.GetChildByTag(doc, (int)XmlTags.SLX_ITEMS);
                if (items != IntPtr.Zero)
                {
                    bXMLReader.Lock(items);
                    int count = bXMLReader.ChildCount(items);
                    // The dictionary is not cleared first: items read here update or add entries
                    // by name, and entries that are not in the file stay as they are.
                    for (int index = 0; index < count; index++)
                    {
                        IntPtr item = bXMLReader.GetChildByIndex(items, index);
                        bXMLReader.Lock(item);

                        string family_Name = bXMLReader.GetTextAttribute(item, (int)XmlTags.SLX_REVITFAMILYNAME);
                        string family_Type = bXMLReader.GetTextAttribute(item, (int)XmlTags.SLX_REVITFAMILYTYPE);
                        string host_face_type = bXMLReader.GetTextAttribute(item, (int)XmlTags.SLX_REVITHOSTFACETYPE);
                        string flip = bXMLReader.GetTextAttribute(item, (int)XmlTags.SLX_REVITFLIP);
                        string handoriented = bXMLReader.GetTextAttribute(item, (int)XmlTags.SLX_REVITHANDORIENTED);
                        // The item element's text is the dictionary key.
                        string itemName = (bXMLReader.GetTextData(item));
                        MappingFamily mf = this.MappingFamily(itemName);
                        mf.FamilyName = family_Name;
                        mf.FamilyType = family_Type;
                        mf.HostFaceType = HostFaceType.None;
                        // Enum.IsDefined matches member names exactly, so a value passes only in a
                        // member's exact spelling. Missing or unknown values fall back to no host
                        // face, no flip and hand-oriented.
                        if (host_face_type != null && Enum.IsDefined(typeof(HostFaceType), host_face_type))
                        {
                            mf.HostFaceType = (HostFaceType)Enum.Parse(typeof(HostFaceType), host_face_type, true);
                        }
                        mf.Flip = false;
                        if (flip != null && Enum.IsDefined(typeof(TrueFalseType), flip))
                        {
                            mf.Flip = (TrueFalseType)Enum.Parse(typeof(TrueFalseType), flip, true) == TrueFalseType.True;
                        }
                        mf.HandOriented = true;

                        if (handoriented != null && Enum.IsDefined(typeof(TrueFalseType), handoriented))
                        {
                            mf.HandOriented = (TrueFalseType)Enum.Parse(typeof(TrueFalseType), handoriented, true) == TrueFalseType.True;
                        }

                        // Each Lock on an element is matched by an Unlock once its children have
                        // been read.
                        mf.ItemDimensionMappings.ReadXml(bXMLReader, item);
                        bXMLReader.Unlock(item, false);
                    }
                    bXMLReader.Unlock(items, false);
                }
                bXMLReader.Unlock(doc, false);
            }
        }

        public void WriteXml(String fileLocation)
        {
            bXMLWrapper bXMLWriter = new bXMLWrapper(fileLocation, (int)MappingDimensions.XmlTags.NO_OF_TAGS);
            InitTagArray(bXMLWriter);
            IntPtr doc = bXMLWriter.AddRootElement((int)XmlTags.SLX_DOC);
            IntPtr items = bXMLWriter.AddChildElement(doc, (int)XmlTags.SLX_ITEMS);
            foreach (KeyValuePair<string, MappingFamily> kvp in this)
            {
                // Entries without a family name are not written, so they do not survive a write
                // and read.
                if (!string.IsNullOrEmpty(kvp.Value.FamilyName))
                {
                    IntPtr item = bXMLWriter.AddChildElement(items, (int)XmlTags.SLX_ITEM);
                    bXMLWriter.SetTextAttribute(item, (int)XmlTags.SLX_REVITFAMILYNAME, kvp.Value.FamilyName);
                    bXMLWriter.SetTextAttribute(item, (int)XmlTags.SLX_REVITFAMILYTYPE, kvp.Value.FamilyType);
                    bXMLWriter.SetTextAttribute(item, (int)XmlTags.SLX_REVITHOSTFACETYPE, kvp.Value.HostFaceType.ToString());
                    // Booleans are written as TrueFalseType names, which pass the IsDefined check
                    // in ReadXml.
                    bXMLWriter.SetTextAttribute(item, (int)XmlTags.SLX_REVITFLIP, kvp.Value.Flip ? TrueFalseType.True.ToString() : TrueFalseType.False.ToString());
                    bXMLWriter.SetTextAttribute(item, (int)XmlTags.SLX_REVITHANDORIENTED, kvp.Value.HandOriented? TrueFalseType.True.ToString() : TrueFalseType.False.ToString());
                    bXMLWriter.SetText(item, kvp.Key);
                    kvp.Value.ItemDimensionMappings.WriteXml(bXMLWriter, item);
                    bXMLWriter.bXMLElement_Compress(item);
                }
            }
            bXMLWriter.bXMLFile_WriteBinary();
        }
        #endregion
    }
}
