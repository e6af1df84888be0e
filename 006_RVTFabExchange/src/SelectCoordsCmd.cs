/*
 * Registers an external command that opens no transaction, changes nothing and always returns
 * Succeeded.
 */
using System;
using System.Windows.Forms;
using Autodesk.Revit.Attributes;
using Autodesk.Revit.DB;
using Autodesk.Revit.DB.Mechanical;
using Autodesk.Revit.UI;

namespace RVTFabExchange
{
    [Transaction(TransactionMode.Manual)]
    [Regeneration(RegenerationOption.Manual)]

    public class SelectCoordsCmd : IExternalCommand
    {

        public Result Execute(
          ExternalCommandData commandData,
          ref String message,
          ElementSet elements)
        {
            return Result.Succeeded;
        }
    }

}
