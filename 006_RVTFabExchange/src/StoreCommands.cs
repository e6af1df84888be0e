using System.Collections.Generic;
using Autodesk.Revit.Attributes;
using Autodesk.Revit.DB;
using Autodesk.Revit.UI;

namespace RVTFabExchange
{
    #region Store Graphics Elements
    /// <summary>
    /// The Revit command for storing the selected elements to be contained in the graphics element section of the RIF file.
    /// </summary>
    [Autodesk.Revit.Attributes.Transaction(Autodesk.Revit.Attributes.TransactionMode.Manual)]
    [Autodesk.Revit.Attributes.Regeneration(Autodesk.Revit.Attributes.RegenerationOption.Manual)]
    public class StoreGraphicsElementsCmd : IExternalCommand
    {
        public Result Execute(ExternalCommandData commandData, ref string message, ElementSet elements)
        {
            // Storing replaces the earlier set instead of adding to it; an empty selection leaves
            // the set empty and disables its buttons.
            Application.GraphicsElements.Clear();
            foreach (ElementId id in commandData.Application.ActiveUIDocument.Selection.GetElementIds())
            {
                // Each element is inserted directly, so an element stored here and also under
                // design lines ends up in both sets.
                Application.GraphicsElements.Insert(commandData.Application.ActiveUIDocument.Document.GetElement(id));
            }

            // The buttons are null if the ribbon was never built; checking ExportButton alone
            // assumes all the buttons were created together.
            if (Application.ExportButton != null)
            {
                // Export is allowed when either set has elements, so clearing one set must leave
                // Export on if the other still has some.
                Application.ExportButton.Enabled = !Application.GraphicsElements.IsEmpty || !Application.DesignLineElements.IsEmpty;
                Application.GraphicsDisplayButton.Enabled = !Application.GraphicsElements.IsEmpty;
                Application.GraphicsClearButton.Enabled = !Application.GraphicsElements.IsEmpty;
            }

            return Autodesk.Revit.UI.Result.Succeeded;
        }
    }
    #endregion

    #region Dispaly Graphics Elements
    /// <summary>
    /// The Revit command to highlight the elements currently stored to power the contents of the graphics element section of the RIF file.
    /// </summary>
    [Autodesk.Revit.Attributes.Transaction(Autodesk.Revit.Attributes.TransactionMode.Manual)]
    [Autodesk.Revit.Attributes.Regeneration(Autodesk.Revit.Attributes.RegenerationOption.Manual)]
    public class DispalyGraphicsElementsCmd : IExternalCommand
    {
        /// <summary>
        /// The Revit command to highlight the elements stored to export to the BIX graphics element geometry.
        /// </summary>
        public Result Execute(ExternalCommandData commandData, ref string message, ElementSet elements)
        {
            // Clears the current selection first so that only stored elements stay highlighted.
            commandData.Application.ActiveUIDocument.Selection.SetElementIds(new List<ElementId>());
            var ids = new List<ElementId>();

            // The stored elements are from the document that was active when they were stored. If
            // another document is active now, their ids may point at nothing or at different
            // elements.
            foreach (Element elem in Application.GraphicsElements)
            {
                ids.Add(elem.Id);
            }
            commandData.Application.ActiveUIDocument.Selection.SetElementIds(ids);

            return Autodesk.Revit.UI.Result.Succeeded;
        }
    }
    #endregion

    #region Clear Graphics Element Selection
    /// <summary>
    /// The Revit command to clear all elements currently stored to provide the contents of the export's BIX graphics element geometry.
    /// </summary>
    [Autodesk.Revit.Attributes.Transaction(Autodesk.Revit.Attributes.TransactionMode.Manual)]
    [Autodesk.Revit.Attributes.Regeneration(Autodesk.Revit.Attributes.RegenerationOption.Manual)]
    public class ClearGraphicsElementsCmd : IExternalCommand
    {
        public Result Execute(ExternalCommandData commandData, ref string message, ElementSet elements)
        {
            Application.GraphicsElements.Clear();
            if (Application.GraphicsDisplayButton != null)
            {
                Application.GraphicsDisplayButton.Enabled = false;
                Application.GraphicsClearButton.Enabled = false;
                // This reads the graphics set right after clearing it, so the result depends only
                // on the design line set.
                Application.ExportButton.Enabled = !Application.GraphicsElements.IsEmpty || !Application.DesignLineElements.IsEmpty;
            }

            return Autodesk.Revit.UI.Result.Succeeded;
        }
    }
    #endregion

    #region Store Selected Design Line Elements
    /// <summary>
    /// The Revit command to store the selected elements to be stored in the design line section of the export RIF file.
    /// </summary>
    [Autodesk.Revit.Attributes.Transaction(Autodesk.Revit.Attributes.TransactionMode.Manual)]
    [Autodesk.Revit.Attributes.Regeneration(Autodesk.Revit.Attributes.RegenerationOption.Manual)]
    public class StoreDesignLineElementsCmd : IExternalCommand
    {
        public Result Execute(ExternalCommandData commandData, ref string message, ElementSet elements)
        {
            // Same rule as storing graphics: the old set is replaced, not extended.
            Application.DesignLineElements.Clear();
            foreach (ElementId id in commandData.Application.ActiveUIDocument.Selection.GetElementIds())
            {
                Application.DesignLineElements.Insert(commandData.Application.ActiveUIDocument.Document.GetElement(id));
            }

            if (Application.ExportButton != null)
            {
                Application.ExportButton.Enabled = !Application.GraphicsElements.IsEmpty || !Application.DesignLineElements.IsEmpty;
                Application.DesignLineDisplayButton.Enabled = !Application.DesignLineElements.IsEmpty;
                Application.DesignLineClearButton.Enabled = !Application.DesignLineElements.IsEmpty;
            }

            return Autodesk.Revit.UI.Result.Succeeded;
        }
    }
    #endregion

    #region Display Currently Selected Design Line Elements
    /// <summary>
    /// The Revit command to highlight the elements stored for export into the design line section of the RIF file.
    /// </summary>
    [Autodesk.Revit.Attributes.Transaction(Autodesk.Revit.Attributes.TransactionMode.Manual)]
    [Autodesk.Revit.Attributes.Regeneration(Autodesk.Revit.Attributes.RegenerationOption.Manual)]
    public class DispalyDesignLineElementsCmd : IExternalCommand
    {
        /// <summary>
        /// This is the actual embedding of the Revit command in the provided Revit dll, IExternalCommand.
        /// </summary>
        public Result Execute(ExternalCommandData commandData, ref string message, ElementSet elements)
        {
            commandData.Application.ActiveUIDocument.Selection.SetElementIds(new List<ElementId>());
            var ids = new List<ElementId>();

            foreach (Element elem in Application.DesignLineElements)
            {
                ids.Add(elem.Id);
            }
            commandData.Application.ActiveUIDocument.Selection.SetElementIds(ids);

            return Autodesk.Revit.UI.Result.Succeeded;
        }
    }
    #endregion

    #region Clear Currently Stored Design Line Elements
    /// <summary>
    /// The Revit command to clear all elements currently stored for export as part of the design line section of the RIF file.
    /// </summary>
    [Autodesk.Revit.Attributes.Transaction(Autodesk.Revit.Attributes.TransactionMode.Manual)]
    [Autodesk.Revit.Attributes.Regeneration(Autodesk.Revit.Attributes.RegenerationOption.Manual)]
    public class ClearDesignLineElementsCmd : IExternalCommand
    {
        /// <summary>
        /// Revit external command that allows a user to clear design line elements.
        /// </summary>
        public Result Execute(ExternalCommandData commandData, ref string message, ElementSet elements)
        {
            Application.DesignLineElements.Clear();
            if (Application.DesignLineDisplayButton != null)
            {
                Application.DesignLineDisplayButton.Enabled = false;
                Application.DesignLineClearButton.Enabled = false;
                Application.ExportButton.Enabled = !Application.GraphicsElements.IsEmpty || !Application.DesignLineElements.IsEmpty;
            }

            return Autodesk.Revit.UI.Result.Succeeded;
        }
    }
    #endregion
}
