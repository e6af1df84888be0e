using Autodesk.Revit.DB;

namespace RVTFabExchange.Import
{
    /// <summary>
    /// Contains a connector and the authority about it
    /// </summary>
    class CreatedConnector
    {
        /// <summary>
        /// Status of created connector
        /// </summary>
        public enum State { NotRequiredYet, RequiredByFitting, SecondTimeRequired }
        /// <summary>
        /// Which type of family created and owns this created connector
        /// </summary>
        public enum ModelType { MEPCurve, FittingFamilyInstance, SimpleFamilyInstance }

        /// <summary>
        /// Created connector
        /// </summary>
        public Connector Connector { get; set; }
        /// <summary>
        /// Status of created connector
        /// </summary>
        public State Status { get; set; }
        /// <summary>
        /// Which type of family created and owns this created connector
        /// </summary>
        public ModelType Type { get; set; }

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="connector">Created connector</param>
        /// <param name="type">Which type of family created and owns this created connector</param>
        public CreatedConnector(Connector connector, ModelType type)
        {
            // Status starts at NotRequiredYet regardless of the connector's state in the model.
            Connector = connector;
            Status = State.NotRequiredYet;
            Type = type;
        }

        /// <summary>
        /// Require this connector and set Status to RequiredByFitting
        /// </summary>
        /// <returns>Connector</returns>
        public Connector RequireConnector()
        {
            // Sets RequiredByFitting even when the status was already SecondTimeRequired.
            // Nothing here moves a connector to SecondTimeRequired; only the Status setter can.
            Status = State.RequiredByFitting;
            return Connector;
        }
    }
}
