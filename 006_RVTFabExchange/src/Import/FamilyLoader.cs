/*
 * Checks that the families needed by imported items are in the Revit document and tries to load
 * each missing one from a family file listed in an XML config inside the given folder. The path
 * constructor reads that config through Deserialize. CheckFamilies loads what it can and builds
 * two messages plus a report of what is still missing. ShowMessages then displays those messages,
 * so it belongs after CheckFamilies. Serialize writes the item list back to the same config file.
 */
using Autodesk.Revit.DB;
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Windows.Forms;
using System.Xml.Serialization;
using RVTFabExchange.Export;

namespace RVTFabExchange.Import
{
    /// <summary>
    /// XmlSerializer writes and reads only the public FamilyLoaderItems property; the private path
    /// and message fields are not part of the file and are set by the path constructor.
    /// </summary>
    [Serializable]
    public class FamilyLoader
    {
        readonly string xmlPath;
        string loadedMessage;
        string missingMessage;
        string reportFileName;
        public List<FamilyLoaderItem> FamilyLoaderItems { get; set; }
        /// <summary>
        /// XmlSerializer creates instances through this parameterless constructor; such an instance
        /// has no config path, messages or report name.
        /// </summary>
        public FamilyLoader() { }
        public FamilyLoader(string path)
        {
            this.xmlPath = Path.Combine(path, "FamilyLoaderConfig.xml");
            // Initialize the variables
            this.FamilyLoaderItems = new List<FamilyLoaderItem>();
            this.loadedMessage = null;
            this.missingMessage = null;
            // The report sits beside the config with its extension changed, e.g.
            // "FamilyLoaderConfig.xml" becomes "FamilyLoaderConfig.log"; ShowMessages opens this
            // file.
            this.reportFileName = Path.ChangeExtension(xmlPath, "log");
            // Load if available from file
            FamilyLoader.Deserialize(this);
        }
        /// <summary>
        /// Returns true only when the document check finds nothing missing. Otherwise it tries to
        /// load each missing family and returns false even if every one was loaded, so a caller
        /// needing a complete set has to check again.
        /// </summary>
        public bool CheckFamilies(List<ImpItem> uniqueImpFamilyItems, Document doc)
        {
            List<ImpItem> missingFamilyTypes;
            // messages of an earlier call on this instance are not shown again
            loadedMessage = null;
            missingMessage = null;
            // check if all the required family types are in the document
            if (!RevitUtils.CheckFamiliesInCurrentDocument(
                uniqueImpFamilyItems,
                out missingFamilyTypes))
            {
                // reset the messages
                Reports reports = new Reports(this.reportFileName);
                reports.Add("Following families are not found:");
                int iLoadedCount = 0;
                int iMissingCount = 0;
                loadedMessage = string.Empty;
                // Check if they are in the loader config file
                foreach (ImpItem item in missingFamilyTypes)
                {
                    Boolean iFound = false;
                    // Only the first config entry whose name matches is tried, ignoring case under
                    // the current culture; a matching entry whose file does not exist ends the
                    // search and leaves the family missing.
                    foreach(FamilyLoaderItem fli in FamilyLoaderItems)
                    {
                        if (fli.FamilyName.Equals(item.Family, StringComparison.CurrentCultureIgnoreCase))                             
                        {
                            if (!File.Exists(fli.FamilyPath))
                            {
                                break;
                            }
                            Family family;
                            iFound = doc.LoadFamily(fli.FamilyPath, out family) && family != null;
                            break;
                        }
                    }
                    if(iFound)
                    {
                        iLoadedCount++;
                        loadedMessage += "\n" + item.Family;    
                    }
                    else
                    {
                        reports.Add(string.Format("- '{0}' / '{1}'", item.Family, item.FamilySymbolName == null ? string.Empty : item.FamilySymbolName));
                        iMissingCount++;
                    }
                }
                // Example: loading "A" and "B" gives "2 Family(ies) loaded to Revit.\nA\nB"; with
                // nothing loaded the message goes back to null and ShowMessages skips it.
                if (iLoadedCount > 0)
                    loadedMessage = iLoadedCount.ToString() + " Family(ies) loaded to Revit." + loadedMessage;
                else
                    loadedMessage = null;
                if (iMissingCount > 0) missingMessage = "Some family(ies) are not loaded.\nThe missing once are shown in the opened text editor.";
                return false;
            }
            return true;
        }
        public void ShowMessages()
        {
            if (loadedMessage != null)
                MessageBox.Show(loadedMessage);

            if (missingMessage != null)
            {
                Process.Start(reportFileName);
                MessageBox.Show(missingMessage, "Missing loaded Families");
            }
        }
        /// <summary>
        /// Static so the constructor can fill its own instance: a fresh FamilyLoader is read from
        /// the file and only its item list is copied over. A missing file leaves the list empty,
        /// and a read error is shown in a message box rather than thrown.
        /// </summary>
        public static void Deserialize(FamilyLoader familyLoader)
        {
            // deserialize the latest setting
            if (File.Exists(familyLoader.xmlPath))
            {
                try
                {
                    using (StreamReader reader = new StreamReader(familyLoader.xmlPath))
                    {
                        XmlSerializer serializer = new XmlSerializer(typeof(FamilyLoader));
                        FamilyLoader result = (FamilyLoader)serializer.Deserialize(reader);
                        familyLoader.FamilyLoaderItems = result.FamilyLoaderItems;
                        reader.Close();
                    }
                }
                catch (Exception ex)
                {
                    MessageBox.Show(string.Format("Family loader file: '{0}' can't be open.\n{1}", familyLoader.xmlPath, ex.Message));
                }

            }

        }
        /// <summary>
        /// Only an instance built with the path constructor has a file path to write to; write
        /// errors are shown in a message box, not thrown.
        /// </summary>
        public void Serialize()
        {
            try
            {
                using (StreamWriter writer = new StreamWriter(xmlPath))
                {
                    XmlSerializer serializer = new XmlSerializer(typeof(FamilyLoader));
                    serializer.Serialize(writer, this);
                    writer.Close();
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show(string.Format("Family loader file: '{0}' can't be open.\n{1}", xmlPath, ex.Message));
            }
        }
    }
}
