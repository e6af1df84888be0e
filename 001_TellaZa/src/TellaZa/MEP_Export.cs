/*
 * Implements the ExportMEP command: the user picks AutoCAD MEP parts, chooses a .RIF destination,
 * and the parts are written into one binary XML file through bXMLWrapper. CmdExportMEP fills the
 * shared fields (editor, database, transaction manager, save path, counter) and starts a
 * transaction before any helper runs. This order matters because the helpers read those fields,
 * and extractItemData opens each part through the transaction manager. Each accepted part becomes
 * a MepExportObj, is written under its own object element and is counted. The transaction is used
 * only for reading and is aborted on success and on failure.
 */
using System;
using Autodesk.AutoCAD.Runtime;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Colors;
using Autodesk.Aec.Building;
using Autodesk.Aec.Building.DatabaseServices;
using bXMLManaged;
using System.Windows.Forms;
using System.IO;
using System.Resources;
using RVTFabExchange;

namespace TellaZa
{
    #region Main Command Class


    public class MEP_Export
    {
        private Editor mEditor;
        private Database mDatabase;
        private Autodesk.AutoCAD.DatabaseServices.TransactionManager mTransMgr;
        private string exportSaveFilePath;
        private Transaction trans;
        /// <summary>
        /// Reset to zero just before extraction, incremented once per written object, and reported
        /// in the completion message.
        /// </summary>
        private Int32 objectsProcessed;

        [CommandMethod("ExportMEP", "ExportMEP", CommandFlags.Modal)]
        public void CmdExportMEP()
        {
            try
            {
                mEditor = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor;
                mDatabase = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Database;
                mTransMgr = mDatabase.TransactionManager;
                exportSaveFilePath = string.Empty;

                // Started before selection so that the GetObject calls in extractItemData,
                // MepExportObj and MepConnector run inside an active transaction, which the
                // AutoCAD transaction manager requires.
                trans = mTransMgr.StartTransaction();

                //let's get the object selection.
                ObjectId[] arrOids = GetMemberObjects("\nSelect MEP Items to Export: ");

                //we have a object set.
                if (arrOids.Length > 0)
                {
                    //need path and file name to save file.
                    exportSaveFilePath = promptForSaveFile();
                    // promptForSaveFile returns an empty string when the dialog is not confirmed,
                    // so an empty path means the user cancelled.
                    if (exportSaveFilePath != string.Empty)
                    {
                        // The wait cursor stays on through extraction and writing, and the finally
                        // block restores the default cursor however the method exits.
                        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor;
                        objectsProcessed = 0;
                        extractItemData(arrOids);
                        mEditor.WriteMessage("Command executed successfully, " + objectsProcessed + " objects processed and saved to " + exportSaveFilePath);
                    }
                    else
                    {
                        mEditor.WriteMessage("\nExport MEP Cancelled");
                    }
                }
                // Nothing was opened for write, so aborting discards no changes and only ends the
                // read transaction.
                trans.Abort();
            }
            catch (System.Exception ex)
            {
                // An exception from selection, the dialog or the export ends up here and is
                // reported on the command line instead of being propagated.
                trans.Abort();
                mEditor.WriteMessage("\nExport MEP failed: " + ex.Message);
            }
            finally
            {
                trans.Dispose();
               
                System.Windows.Forms.Cursor.Current = Cursors.Default;
            }
        }

        private string promptForSaveFile()
        {
            SaveFileDialog saveDialog = new SaveFileDialog();

            string resultFile = string.Empty;

            string filePath = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Name;
            //find file extension
            FileInfo fileInfo = new System.IO.FileInfo(Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Name);
            string fileExt = fileInfo.Extension;

            saveDialog.InitialDirectory = "C:\\";
            saveDialog.AddExtension = true;
            saveDialog.Filter = "MEP Export File (*.RIF)|*.RIF";
            saveDialog.Title = "MEP Export File Location";
            // Proposes the drawing's own path without its extension. For Plans\a.dwg the extension
            // is .dwg, so the suggestion is Plans\a, and AddExtension appends .RIF to it.
            saveDialog.FileName = filePath.Replace(fileExt,"");

            if (saveDialog.ShowDialog() == DialogResult.OK)
            {
                resultFile = saveDialog.FileName;
            }
            saveDialog.Dispose();

            return resultFile;
        }

        /// <summary>
        /// Builds the tree doc &gt; objects &gt; object, with one object element per accepted part,
        /// then writes the whole file once at the end. Parts that Utils.isMEPExportObject rejects
        /// are skipped and not counted.
        /// </summary>
        private void extractItemData(ObjectId[] arrOids)
        {
            bXMLWrapper bXMLWriter = new bXMLWrapper(exportSaveFilePath, (int)XmlTags.NO_OF_TAGS); //call to the API to instantiate the object
            IntPtr slx_objects = IntPtr.Zero;

            try
            {
                bXmlUtils.InitTagArray(bXMLWriter);
                IntPtr slx_doc = bXMLWriter.AddRootElement((int)XmlTags.SLX_DOC); // SLX_DOC < doc />
                slx_objects = bXMLWriter.AddChildElement(slx_doc, (int)XmlTags.SLX_OBJECTS);

                foreach (ObjectId oid in arrOids)
                {
                    MepExportObj mepObj = null;
                    // The third argument also opens erased objects. The cast to Member relies on
                    // the selection filter having admitted only MEP part types.
                    Member memberObj = (Member)mTransMgr.GetObject(oid, OpenMode.ForRead, true);
                    if (Utils.isMEPExportObject(memberObj))
                    {
                        mepObj = new MepExportObj(memberObj);
                        if (mepObj != null)
                        {
                            IntPtr slx_object = bXMLWriter.AddChildElement(slx_objects, (int)XmlTags.SLX_OBJECT);
                            mepObj.WriteXml(bXMLWriter, slx_object);
                            // Each object element is compressed right after its content is
                            // written, before the next part is added.
                            bXMLWriter.bXMLElement_Compress(slx_object);
                            objectsProcessed++;
                        }
                    }
                }
                // Written only after every part was added; a part that fails ends the export
                // with nothing written, and the error reaches the command.
                bXMLWriter.bXMLFile_WriteBinary(); // write the file after all the calls are added
            }
            catch (System.Exception)
            {
                throw;
            }
        }


        /// <summary>
        /// Prompts for a selection restricted by DXF entity name. Returns the chosen ids, or null
        /// when the prompt is cancelled.
        /// </summary>
        private ObjectId[] GetMemberObjects(string prompt)
        {
            try
            {
                PromptSelectionOptions options = new PromptSelectionOptions();
                options.MessageForAdding = prompt;
                //let's set a filter to filter our selection to data that is of type MEP Export. If there is no mep objects it will throw an error.
                TypedValue typeVal = new TypedValue((int)DxfCode.Start, "AECB_DUCT,AECB_DUCTFITTING,AECB_DUCTFLEX,AECB_MVPART,AECB_PIPEFITTING,AECB_PIPE,AECB_PIPEFLEX,AECB_CABLETRAY,AECB_CABLETRAYFITTING,AECB_CONDUIT,AECB_CONDUITFITTING");
                // DxfCode.Start treats the comma-separated names as alternatives, so any of these
                // eleven entity types can be picked. Keep the list in step with
                // Utils.isMEPExportObject, which checks each selected object again.
                SelectionFilter filter = new SelectionFilter(new TypedValue[] { typeVal });

                PromptSelectionResult selRes = mEditor.GetSelection(options, filter);

                if (selRes.Status == PromptStatus.Cancel)
                {
                    return null;
                }
                return selRes.Value.GetObjectIds();
            }
            catch (System.Exception ex)
            {
                throw ex;
            }
        }


        /// <summary>
        /// Prompts for one entity of class Member or a class derived from it (false allows
        /// subclasses) and opens it for write. Returns null for any prompt status other than OK. It
        /// overwrites the shared editor, database and transaction manager fields, and its GetObject
        /// calls need a transaction the caller has already started.
        /// </summary>
        private Member getMemberObject(string prompt)
        {
            Member memberObj = null;
            try
            {
                mEditor = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor;
                mDatabase = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Database;
                mTransMgr = mDatabase.TransactionManager;

                PromptEntityOptions options = new PromptEntityOptions(prompt);
                options.SetRejectMessage("\nObject must be of type Member.");
                options.AddAllowedClass(typeof(Autodesk.Aec.Building.DatabaseServices.Member), false);

                PromptEntityResult memberResult = mEditor.GetEntity(options);
                if (memberResult.Status != PromptStatus.OK)
                {
                    return null;
                }

                ObjectId memberOID = memberResult.ObjectId;
                BlockTable btab = (BlockTable)mTransMgr.GetObject(mDatabase.BlockTableId, OpenMode.ForRead);
                BlockTableRecord btr = (BlockTableRecord)mTransMgr.GetObject(btab[BlockTableRecord.ModelSpace], OpenMode.ForWrite);

                memberObj = (Member)mTransMgr.GetObject(memberOID, OpenMode.ForWrite);
            }
            catch (System.Exception ex)
            {
                throw ex;
            }

            return memberObj;
        }

    }
    #endregion

}
