using System;


namespace RVTFabExchange.Export
{

    /// <summary>
    /// Contains Fabrication Item (Type) name and file path. Item name is also Revit Family name.
    /// </summary>
    [Serializable]
    public class FamilyLoaderItem
    {
        /// <summary>
        /// Item name. This is also Revit Family name.
        /// </summary>
        public string FamilyName { get; set; }
        /// <summary>
        /// Public get/set properties and the parameterless constructor let XmlSerializer round-trip
        /// this item. That constructor leaves both properties null.
        /// </summary>
        public string FamilyPath { get; set; }

        /// <summary>
        /// Default ctor needed for serializer.
        /// </summary>
        public FamilyLoaderItem() { }
        public FamilyLoaderItem(string name, string path)
        {
            FamilyName = name;
            FamilyPath = path;
        }
    }
}
