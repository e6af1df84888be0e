using System;
using System.Collections.Generic;
using System.IO;
using System.Xml.Serialization;
using System.Windows.Forms;

namespace RVTFabExchange.Export
{
    /// <summary>
    /// Ignored family names (Fabrication FamiliyType) from fabrication-Configurations.xml in
    /// Fabrication install folder "C:\ProgramData\Autodesk\Revit\Addins\2014\Autodesk Fabrication CADmep\DataBase Files".
    /// </summary>
    public class ExcludeFamilies
    {
        /// <summary>
        /// Private, so XmlSerializer neither writes nor restores it. Only the path constructor sets
        /// it.
        /// </summary>
        private string xmlPath;

        /// <summary>
        /// Family list
        /// </summary>
        public List<string> Families { get; set; }

        /// <summary>
        /// Default constructor needed for XmlSerializer
        /// </summary>
        public ExcludeFamilies() { }

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="path">path to ExcludeFamiliesConfig.xml</param>
        public ExcludeFamilies(string path)
        {
            this.xmlPath = Path.Combine(path, "ExcludeFamiliesConfig.xml");
        }

        /// <summary>
        /// Deserialize ExcludeFamiliesConfig.xml and get list of excluded family names (Fabrication family types)
        /// </summary>
        /// <param name="ignoredFamilies"></param>
        public static void Deserialize(ref ExcludeFamilies ignoredFamilies)
        {
            // With no file, the passed instance stays as it was and Families keeps whatever it
            // held.
            if (File.Exists(ignoredFamilies.xmlPath))
            {
                try
                {
                    using (StreamReader reader = new StreamReader(ignoredFamilies.xmlPath))
                    {
                        XmlSerializer serializer = new XmlSerializer(typeof(ExcludeFamilies));
                        // The caller's reference is replaced by the deserialized object, whose
                        // xmlPath is null because the field is not serialized.
                        ignoredFamilies = (ExcludeFamilies)serializer.Deserialize(reader);
                    }
                }
                catch (Exception e)
                {
                    // On failure the original instance is kept, and the error is only shown, not
                    // thrown.
                    MessageBox.Show(string.Format("Family loader file: '{0}' can't be open.\n{1}",
                        ignoredFamilies.xmlPath, e.Message));
                }
            }
        }
        
        /// <summary>
        /// Serialize ExcludeFamiliesConfig.xml
        /// </summary>
        public void Serialize()
        {
            try
            {
                // StreamWriter replaces any existing file at xmlPath.
                using (StreamWriter writer = new StreamWriter(this.xmlPath))
                {
                    XmlSerializer serializer = new XmlSerializer(typeof(ExcludeFamilies));
                    serializer.Serialize(writer, this);
                }
            }
            catch (Exception e)
            {
                MessageBox.Show(string.Format("IgnoredFamilies file: '{0}' can't be open.\n{1}",
                    this.xmlPath, e.Message));
            }
        }
    }
}
