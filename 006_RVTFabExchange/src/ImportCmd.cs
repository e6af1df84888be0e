/*
 * Runs a FAB import into the active Revit document. Execute first stores the UI application, the
 * document, its creation object and an unstarted "ImportFAB" transaction in static properties,
 * where other import code can reach them. It then asks for a RIF file, creates the reports and
 * mapping service system, reads the mappings, asks for a BIX file and shows the mapping dialog.
 * Only after OK does it start the transaction and read the items. ExecuteTest separately builds a
 * supply air system from the current selection.
 */
using System;
using System.Windows.Forms;
using Autodesk.Revit.Attributes;
using Autodesk.Revit.DB;
using Autodesk.Revit.DB.Mechanical;
using Autodesk.Revit.DB.Plumbing;
using Autodesk.Revit.UI;

namespace RVTFabExchange
{
    [Transaction(TransactionMode.Manual)]
    [Regeneration(RegenerationOption.Manual)]
    public class ImportCmd : IExternalCommand
    {
        /// <summary>
        /// These statics are valid only while Execute runs: it sets them at the start, and its
        /// finally block resets the first four to null.
        /// </summary>
        public static Document ActiveDocument { get; set; }

        public static Autodesk.Revit.Creation.Document CreationDocument { get; set; }

        public static UIApplication UIApplication { get; set; }

        public static Import.Reports Reports { get; set; }

        public static Import.MappingServiceSystem ImpServiceSystem { get; set; }

        public static Transaction ImportTransaction { get; set; }

        /// <summary>
        /// Builds a mechanical system from the selection. Selected Mechanical Equipment supplies
        /// the base connector and each selected Air Terminal adds one connector; categories are
        /// matched by their name string.
        /// </summary>
        public Result ExecuteTest(ExternalCommandData commandData, ref String messages, ElementSet elements)
        {
            UIApplication revit = commandData.Application;
            Document doc = revit.ActiveUIDocument.Document;
            using Transaction t = new Transaction(doc, "ExComm");
            t.Start();

            ConnectorSet connectorSet = new ConnectorSet();
            Connector ahu_connector = null;
            ConnectorSetIterator connectoriterator = null;

            foreach (ElementId eleId in revit.ActiveUIDocument.Selection.GetElementIds())
            {
                Element ele = doc.GetElement(eleId);
            
                if (ele is FamilyInstance)
                {
                        FamilyInstance famIns = ele as FamilyInstance;
                        Family fam = famIns.Symbol.Family;
                        if (fam.FamilyCategory.Name == "Mechanical Equipment")
                        {
                            if (famIns.MEPModel != null)
                            {
                                connectoriterator = famIns.MEPModel.ConnectorManager.Connectors.ForwardIterator();
                                // The scan stops at the first outgoing HVAC supply-air connector.
                                // If several equipment instances match, the last one visited
                                // becomes the base.
                                while (connectoriterator.MoveNext())
                                 {
                                     Connector conn = connectoriterator.Current as Connector;
                                     if (conn.Domain == Domain.DomainHvac && 
                                         conn.Direction == FlowDirectionType.Out && 
                                         conn.DuctSystemType == DuctSystemType.SupplyAir)
                                     {
                                            ahu_connector = conn;
                                            break;
                                     }
                                 }
                            }
                        }
                        else if (fam.FamilyCategory.Name == "Air Terminals")
                        {
                            connectoriterator = famIns.MEPModel.ConnectorManager.Connectors.ForwardIterator();
                            // Only the first connector in iterator order is taken from each
                            // terminal.
                            connectoriterator.MoveNext();
                            connectorSet.Insert(connectoriterator.Current as Connector);
                        }
                }
            }

            // The system is created and renamed inside transaction t, so both are committed
            // together at the commit below.
            MechanicalSystem ds1 = revit.ActiveUIDocument.Document.Create.NewMechanicalSystem(ahu_connector, connectorSet, DuctSystemType.SupplyAir);

            ds1.Name = "Test System";

            t.Commit();

            return Result.Succeeded;

        }

        public Result Execute(
          ExternalCommandData commandData,
          ref String message,
          ElementSet elements)
        {
            // This stays false unless every dialog was accepted and the items were read without
            // throwing. It decides between commit and rollback and sets the returned Result.
            bool complete = false;

            // so as to initialize the neccessary services for using RevitUtils
            RevitUtils.Init();

            UIApplication = commandData.Application;
            ActiveDocument = commandData.Application.ActiveUIDocument.Document;
            CreationDocument = ActiveDocument.Create;
            // The transaction is created here but not started. It starts only after the mapping
            // dialog returns OK, so cancelling any earlier step leaves the document unchanged.
            ImportTransaction = new Transaction(ActiveDocument, "ImportFAB");

            try
            {
                String filename;
                if (Utils.GetRIFFile(out filename))
                {

                    Application.SetLastUsedRIFFile(filename);
                    Reports = new RVTFabExchange.Import.Reports(filename);

                    ImpServiceSystem = new RVTFabExchange.Import.MappingServiceSystem();

                    String bixfilename;
                    Import.RIFReader riffile = new Import.RIFReader(filename);
                    // Because of short-circuit &&, the BIX file is asked for only when the
                    // mappings were read successfully.
                    if (riffile.ReadMappings() && Utils.GetBIXFile(out bixfilename))
                    {
                            RVTFabExchange.Import.MappingUI mapUI = new RVTFabExchange.Import.MappingUI(riffile, bixfilename);
                            if (mapUI.ShowDialog() == System.Windows.Forms.DialogResult.OK) 
                            {
                                Application.SetSettings();

                                // Settings are applied before the transaction starts, so item
                                // reading sees them.
                                ImportTransaction.Start();
                                riffile.ReadItems();
                                // The model is regenerated after the items are created and before
                                // the commit in the finally block.
                                ActiveDocument.Regenerate();
                                complete = true;
                            }
                    }
                }
            }
            finally
            {
                // Only a started transaction may be committed or rolled back. It has not started when
                // any dialog was cancelled, and it is rolled back when reading the items throws.
                if (ImportTransaction.HasStarted())
                    if (complete)
                    {
                        // An exception raised by the commit is shown to the user instead of leaving
                        // the command, and the command fails.
                        try
                        {
                            ImportTransaction.Commit();
                        }
                        catch (Exception)
                        {
                            TaskDialog.Show("Import Error", "Error Encountered, System could not be created", TaskDialogCommonButtons.Ok);
                            complete = false;
                        }
                    }
                    else
                        ImportTransaction.RollBack();

                // The statics are cleared on every path. An exception from reading the items still
                // leaves the method after this cleanup.
                ActiveDocument = null;
                CreationDocument = null;
                UIApplication = null;
                Reports = null;
            }

            // Failed covers cancelled dialogs, unread mappings, a throwing read or a failed
            // commit.
            return complete ? Result.Succeeded : Result.Failed;
        }

        /// <summary>
        /// This factor multiplies millimetres to give feet: 304.8 × (1/304.8) = 1.0 ft.
        /// </summary>
        public static double DrawingFeetFactor = Constants.MillimetersToFeet;

    }
}
