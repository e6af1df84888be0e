/*
 * Plain data holders for rebuilding the connections of imported elements. ImpConnector carries a
 * connector's geometry and a reference to what it connects to, HandledItem pairs an element with
 * its connectors, and ImpSystemCandidate gathers Revit connectors of one prospective MEP system by
 * flow direction.
 */
using Autodesk.Revit.DB;
using System;
using System.Collections.Generic;

namespace RVTFabExchange.Import
{
    public class ImpConnectorConnection
    {
        public String Guid;
        public int Index;

        public ImpConnectorConnection() { }
    }
    public class ImpConnector
    {
        public int Index;
        public XYZ Origin;
        public XYZ POrigin;
        public XYZ OutVec;
        public XYZ WidthVec;
        public XYZ HeightVec;
        public double Height;
        public double Width;
        public ImpConnectorConnection Connection;
        public ConnectorProfileType Shape;
        public string MEPSystemName;

        public ImpConnector() { }
    }

    public class HandledItem
    {
        public ElementId Id;
        public List<ImpConnector> Connectors;

        public HandledItem() { }
    }

    public class ImpSystemCandidate
    {
        public String Name { get; set; }
        public Domain Domain { get; set; }
        public Autodesk.Revit.DB.Mechanical.DuctSystemType DuctSystemType { get; set; }
        public Autodesk.Revit.DB.Plumbing.PipeSystemType PipeSystemType { get; set; }
        public Autodesk.Revit.DB.Electrical.ElectricalSystemType ElectricalSystemType { get; set; }
        public ConnectorSet ConnectorsBidirectional { get; set; }
        public ConnectorSet ConnectorsIn { get; set; }
        public ConnectorSet ConnectorsOut { get; set; }


        /// <summary>
        /// Takes the domain from the given connector and copies its duct or pipe system type for
        /// HVAC or piping; for other domains both keep their default value. The connector itself is
        /// not added, so a caller adds it through AddConnector.
        /// </summary>
        public ImpSystemCandidate(String name, Connector connector)
        {
            Name = name;
            Domain = connector.Domain;

            if (Domain == Domain.DomainHvac)
            {
                DuctSystemType = connector.DuctSystemType;
            }
            if (Domain == Domain.DomainPiping)
            {
                PipeSystemType = connector.PipeSystemType;
            }

            ConnectorsBidirectional = new ConnectorSet();
            ConnectorsIn = new ConnectorSet();
            ConnectorsOut = new ConnectorSet();
        }

        /// <summary>
        /// Connectors outside the HVAC and piping domains are ignored. In and Out go to their own
        /// sets, and every other direction goes to the bidirectional set.
        /// </summary>
        public void AddConnector(Connector connector)
        {
            if (connector.Domain == Domain.DomainHvac || connector.Domain == Domain.DomainPiping)
            {
                if (connector.Direction == FlowDirectionType.In)
                {
                    ConnectorsIn.Insert(connector);
                }
                else if (connector.Direction == FlowDirectionType.Out)
                {
                    ConnectorsOut.Insert(connector);
                }
                else
                {
                    ConnectorsBidirectional.Insert(connector);
                }
            }
        }

        /// <summary>
        /// Example: two inlets, one outlet and no bidirectional connector give 3.
        /// </summary>
        public int ConnectorCount()
        {
            return ConnectorsBidirectional.Size + ConnectorsIn.Size + ConnectorsOut.Size;
        }
    }
}
