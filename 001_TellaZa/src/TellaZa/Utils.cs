/*
 * Type tests on AutoCAD MEP members used by the export. isMEPExportObject admits the duct, pipe,
 * cable tray, conduit and multi-view part classes. isFlex picks out flexible ducts and pipes, for
 * which MepExportObj reads spline control points.
 */
using Autodesk.Aec.Building.DatabaseServices;
using Autodesk.Aec.Building.Hvac.DatabaseServices;
using Autodesk.Aec.Building.Piping.DatabaseServices;
using Autodesk.Aec.Building.Elec.DatabaseServices;


namespace TellaZa
{
    public static class Utils
    {
        public static bool isMEPExportObject(Member memberObj)
        {
            bool retBoolean = false;

            if ((memberObj is Duct) || (memberObj is DuctFitting) || (memberObj is DuctFlex) || (memberObj is MultiViewPart) ||
            (memberObj is Pipe) || (memberObj is PipeFitting) || (memberObj is PipeFlex) ||
            (memberObj is CableTray) || (memberObj is CableTrayFitting) || (memberObj is Conduit) || (memberObj is ConduitFitting) ||
            memberObj == null)
            {
                retBoolean = true;
            }

            return retBoolean;
        }


        /// <summary>
        /// True only for DuctFlex or PipeFlex, which getFlexPoints relies on when it falls back to
        /// PipeFlex.
        /// </summary>
        public static bool isFlex(Member memberObj)
        {
            bool retBoolean = false;

            if (memberObj is DuctFlex || memberObj is PipeFlex)
            {
                retBoolean = true;
            }

            return retBoolean;
        }
    }
}
