/*
 * Captures one connector of an AutoCAD MEP part: its profile shape and nominal size, its position,
 * the layout direction at that point, and a width vector. The constructor fetches the connector's
 * profile definition through the transaction manager and computes these values at once, so it must
 * run inside an open transaction. MepExportObj.getMepObjConnectors creates one instance per usable
 * connector and later writes each one through WriteXml.
 */
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.Aec.Building.DatabaseServices;
using Autodesk.AutoCAD.ApplicationServices;

using Autodesk.AutoCAD.Geometry;
using bXMLManaged;
using Autodesk.Aec.DatabaseServices;

namespace TellaZa
{
    internal partial class MepConnector
    {
        ConnectionComponentMember mepConn;
        Autodesk.Aec.Building.DatabaseServices.ProfileDefinition profDef;
        Member member;



        public string shape { get; set; }
        public double height { get; set; }
        public double width { get; set; }
        public Vector3d location { get; set; }
        public Vector3d projectedOrigin { get; set; }
        public Vector3d normalVector { get; set; }
        public Vector3d widthVector { get; set; }
        public int index { get; set; }


        public MepConnector(ConnectionComponentMember conn, Autodesk.AutoCAD.DatabaseServices.TransactionManager mTransMgr, Member memberObj, int connIndex)
        {
            this.mepConn = conn;
            this.member = memberObj;
            this.index = connIndex;

            // Has to come before the shape, height and width getters, which all read profDef. The
            // profile definition is opened for read only.
            this.profDef = (Autodesk.Aec.Building.DatabaseServices.ProfileDefinition)mTransMgr.GetObject(this.mepConn.ProfileId, OpenMode.ForRead);

            this.shape = this.getMepConnectorShape();
            this.height = this.getMepConnectorHeight();
            this.width = this.getMepConnectorWidth();
            this.location = this.getMepConnectorPosition();
            this.normalVector = this.getMepConnectorDirection();
            this.widthVector = this.getMepConnectorWidthVector();
        }

        private string getMepConnectorShape()
        {
            return profDef.ProfileShape.ToString();
        }

        private double getMepConnectorHeight()
        {
            return this.profDef.NominalHeight;
        }

        private double getMepConnectorWidth()
        {
            return this.profDef.NominalWidth;
        }

        private Vector3d getMepConnectorPosition()
        {
            // The connector point, expressed as a vector from the world origin.
            return this.mepConn.Point.GetAsVector();
        }

        private Vector3d getMepConnectorDirection()
        {
            // The member's layout direction at the connector point, used as the connector's
            // normal.
            return this.member.GetLayoutNodeDirectionAtPoint(mepConn.Point);
        }

        private Vector3d getMepConnectorWidthVector()
        {
            // The Y axis of the layout node coordinate system chosen by index; MepExportObj passes
            // the connector's NodeId as that index.
            return this.member.GetLayoutNodeCoordinateSystem(this.index).CoordinateSystem3d.Yaxis;
        }

    }
}
