/*
 * Static helpers that pick the files used by the program: a RIF file, a mapping definition file
 * (opened, or named for saving) and a family file. Each dialog starts in the folder of the
 * previous path when that file still exists, and reports cancel as false or an empty string.
 * GetBIXFile shows no dialog. It falls back to a default mapping file under the common application
 * data folder and creates that file empty if needed. Only GetMappingDefinitionFileName records the
 * chosen path, through Application.SetLastUsedBIXFile.
 */
using System;
using System.IO;
using System.Windows.Forms;

namespace RVTFabExchange
{
    public static class Utils
    {
        //Gets the last Revit Import File.
        public static bool GetRIFFile(out string RIFFileName)
        {
            // The out value is set before the dialog opens, so on cancel the caller still receives
            // the last used path rather than a chosen one.
            RIFFileName = Application.LastUsedRIFFile;

            OpenFileDialog pFileDlg = new OpenFileDialog();

            // A null path, or one whose file is gone, leaves the dialog's default folder instead
            // of preselecting it.
            if ((RIFFileName != null) &&
                (File.Exists(RIFFileName)))
            {
                pFileDlg.InitialDirectory = Path.GetDirectoryName(RIFFileName);
                pFileDlg.FileName = Path.GetFileName(RIFFileName);
            }
            pFileDlg.Filter = "Revit Import File (*.RIF)|*.RIF";
            if (pFileDlg.ShowDialog() != DialogResult.OK)
            {
                return false;
            }

            RIFFileName = pFileDlg.FileName;

            return true;
        }

        //Gets the Mapping Definition BIX file.
        public static bool GetBIXFile(out string BIXFileName)
        {
            BIXFileName = Application.LastUsedBIXFile;

            // File.Exists is also false for a null or empty path, so any unusable last path falls
            // back to the default file.
            if (!File.Exists(BIXFileName))
            {
                BIXFileName = System.Environment.GetFolderPath(System.Environment.SpecialFolder.CommonApplicationData) + @"\Autodesk\FABtoRME\2014\RvtMapDefinition.MAP";

                try
                {
                    if (!Directory.Exists(Path.GetDirectoryName(BIXFileName)))
                    {
                        Directory.CreateDirectory(Path.GetDirectoryName(BIXFileName));
                    }

                    // An existing default file is left as it is, and only a missing one is
                    // created. The stream that File.Create returns is disposed at once, so the
                    // file is not held open.
                    if (!File.Exists(BIXFileName))
                    {
                        File.Create(BIXFileName).Dispose();
                    }
                }
                catch (System.Exception)
                {
                    MessageBox.Show(string.Format("Error Creating Family mapping file\n{0}.", BIXFileName));
                    return false;
                }
            }

            return true;
        }
        #region File Dialogs
        // Family selection dialog. Used in the Import command for Family 
        public static string GetFamilyNameFromUser(string dboxTitle, ref string familyFileName)
        {
            OpenFileDialog pFileDlg = new OpenFileDialog();

            string dirPath = Application.FamilyLibraryPath();
            // An empty library path leaves the dialog's own starting folder.
            if (dirPath.Length > 0)
            {
                pFileDlg.InitialDirectory = dirPath;
            }

            pFileDlg.CheckFileExists = true;
            pFileDlg.AddExtension = true;
            pFileDlg.DefaultExt = "rfa";
            pFileDlg.Filter = "Revit Family Files (*.rfa)|*.rfa";
            pFileDlg.Multiselect = false;

            if ((dboxTitle != null) && (dboxTitle != string.Empty))
            {
                pFileDlg.Title = dboxTitle;
            }
            else
            {
                pFileDlg.Title = "Select a Revit Family file";
            }

            // On OK the path goes into both the ref argument and the return value. On cancel the
            // ref value is unchanged and "" is returned.
            if (pFileDlg.ShowDialog() == DialogResult.OK)
            {
                familyFileName = pFileDlg.FileName;
                return familyFileName;
            }

            return "";
        }

        //Select the Mapping File in Open mode. Used in Import
        public static bool GetMappingDefinitionFileName(string dboxTitle, ref string mappingBIXFileName)
        {
            OpenFileDialog pFileDlg = new OpenFileDialog();

            if ((mappingBIXFileName != null) && (File.Exists(mappingBIXFileName)))
            {
                pFileDlg.InitialDirectory = Path.GetDirectoryName(mappingBIXFileName);
                pFileDlg.FileName = Path.GetFileName(mappingBIXFileName);
            }

            pFileDlg.CheckFileExists = false;
            pFileDlg.AddExtension = true;
            pFileDlg.DefaultExt = "MAP";
            pFileDlg.Filter = "Mapping Definition File (*.MAP)|*.MAP";
            pFileDlg.Multiselect = false;

            if ((dboxTitle != null) && (dboxTitle != string.Empty))
            {
                pFileDlg.Title = dboxTitle;
            }
            else
            {
                pFileDlg.Title = "Select a Mapping Definition File";
            }

            // The dialog itself does not require the file to exist, so this check rejects a typed
            // name that is not on disk. Only an existing file is stored as last used.
            if ((pFileDlg.ShowDialog() == DialogResult.OK) && File.Exists(pFileDlg.FileName))
            {
                mappingBIXFileName = pFileDlg.FileName;
                Application.SetLastUsedBIXFile(mappingBIXFileName);
                return true;
            }

            return false;
        }

        //Select the Mapping File in Save mode (Doesn't actually save). Used in Import
        public static bool SetMappingDefinitionFileName(string dboxTitle, ref string mappingBIXFileName)
        {
            SaveFileDialog pFileDlg = new SaveFileDialog();

            if ((mappingBIXFileName != null) && (File.Exists(mappingBIXFileName)))
            {
                pFileDlg.InitialDirectory = Path.GetDirectoryName(mappingBIXFileName);
                pFileDlg.FileName = Path.GetFileName(mappingBIXFileName);
            }

            pFileDlg.CheckFileExists = false;
            pFileDlg.AddExtension = true;
            pFileDlg.DefaultExt = "MAP";
            pFileDlg.Filter = "Mapping Definition File (*.MAP)|*.MAP";

            if ((dboxTitle != null) && (dboxTitle != string.Empty))
            {
                pFileDlg.Title = dboxTitle;
            }
            else
            {
                pFileDlg.Title = "Save Mapping Definition File as";
            }

            // The chosen name is only returned. Unlike the open variant, it is not recorded as
            // last used and not checked for existence.
            if (pFileDlg.ShowDialog() == DialogResult.OK)
            {
                mappingBIXFileName = pFileDlg.FileName;
                return true;
            }

            return false;
        }
        #endregion
    }
}
