using Autodesk.Aec.Building.DatabaseServices;

namespace TellaZa
{
    internal partial class MepExportObj
    {
        /// <summary>
        /// The name of the MEP system the part belongs to; it is written as the part's service.
        /// </summary>
        private string getMepObjSystemName()
        {
            return memberObj.SystemName;
        }
    }
}
