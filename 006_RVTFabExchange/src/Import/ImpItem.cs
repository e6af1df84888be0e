/*
 * An imported item whose family and family type live in a MappingFamilyDictionary entry keyed by
 * the item name, so items sharing that dictionary and name share one mapping. Callers fill its
 * dimension list through ItemDimensions, and FamilySymbol and HostFaceType hold per-placement
 * state that Clear resets.
 */
using Autodesk.Revit.DB;
using System;
using System.Collections.Generic;

namespace RVTFabExchange.Import
{
    public class ImpItem : IEquatable<ImpItem>
    {
        private List<ImpDimension> itemDimensions;
        public string Name { get; set; }
        public MappingFamilyDictionary FamilyDictionary { get; set; }
        public ConnectorProfileType Shape { get; set; }
        public string Family
        {
            // Setting creates the dictionary entry on demand, while getting never creates one and
            // yields null while no entry exists. FamilyDictionary must be set and Name non-null
            // before either is used.
            set
            {
                if (!FamilyDictionary.ContainsKey(Name))
                    FamilyDictionary.Add(Name, new MappingFamily());
                FamilyDictionary[Name].FamilyName = value;
            }
            get
            {
                if (!FamilyDictionary.ContainsKey(Name))
                    return null;
                else
                    return FamilyDictionary[Name].FamilyName;
            }
        }
        public string FamilySymbolName
        {
            set
            {
                if (!FamilyDictionary.ContainsKey(Name))
                    FamilyDictionary.Add(Name, new MappingFamily());
                FamilyDictionary[Name].FamilyType = value;
            }
            get
            {
                if (!FamilyDictionary.ContainsKey(Name))
                    return null;
                else
                    return FamilyDictionary[Name].FamilyType;
            }
        }
        public List<ImpDimension> ItemDimensions
        {
            get { return itemDimensions; }
        }
        public Object FamilySymbol { get; set; }
        public HostFaceType HostFaceType { get; set; }
        public Boolean Flip { get; set; }
        public Boolean HandOriented { get; set; }
        public ImpItem(string itemName, MappingFamilyDictionary itemFamilyDict)
        {
            this.Shape = (ConnectorProfileType)(-1);
            this.Name = itemName;
            this.FamilyDictionary = itemFamilyDict;
            this.itemDimensions = new List<ImpDimension>();
            this.HostFaceType = HostFaceType.None;
            this.Flip = false;
            this.HandOriented = true;
        }

        /// <summary>
        /// Resets only the placement state; the family mapping in the dictionary is kept.
        /// </summary>
        public void Clear()
        {
            FamilySymbol = null;
            this.HostFaceType = HostFaceType.None;
        }
        /// <summary>
        /// Looks up any dimension by name, ignoring case, and takes the first match; when nothing
        /// matches, value is left untouched and false is returned.
        /// </summary>
        public Boolean GetDiameter(string key, ref double value)
        {
            foreach (ImpDimension item in itemDimensions)
            {
                if (item.Name.Equals(key, StringComparison.OrdinalIgnoreCase))
                {
                    value = item.Value;
                    return true;
                }
            }
            return false;
        }

        /// <summary>
        /// Prefers the family name, then the type name, then a fixed placeholder text.
        /// </summary>
        public string FamilyDescription()
        {
            if (this.Family == null)
            {
                if (this.FamilySymbolName == null)
                {
                    return "null)";
                }
                else
                {
                    return this.FamilySymbolName;
                }
            }
            else
            {
                return this.Family;
            }
        }

        /// <summary>
        /// Returns Name when set, otherwise the mapped family name, which can be null.
        /// </summary>
        public string Description()
        {
            if (this.Name == null)
            {
                if ("null -> " + this.Family == null)
                {
                    return "null";
                }
                else
                {
                    return this.Family;
                }
            }
            else
            {
                return this.Name;
            }
        }

        /// <summary>
        /// Items are equal when their names match exactly; List.Contains and similar lookups use
        /// this through IEquatable.
        /// </summary>
        public bool Equals(ImpItem other)
        {
            return other.Name == this.Name;
        }
    }
}
