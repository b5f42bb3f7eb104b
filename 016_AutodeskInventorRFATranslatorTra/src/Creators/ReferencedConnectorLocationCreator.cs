/*
 * Builds a Revit ConnectorElement for an imported connector whose location refers to a planar face
 * of the host model and, optionally, an edge on one of that face's loops. Create first asks the
 * matching manager for the Revit face that matches the imported face. It looks up a matching edge
 * only when that face has at least two edge loops. It then dispatches on the connector definition
 * type to one of five helpers, which pass the face reference and edge to the object factory. Last,
 * it compares the new connector's direction with the imported one and flips it in a separate
 * transaction when needed. Revit API failures inside the helpers are wrapped as
 * ConnectorCreatorException, which Create logs against the connector id and rethrows.
 */
using Autodesk.Inventor.RFATranslator.Translate.Component;
using Autodesk.Inventor.RFATranslator.Translate.RevitServer.Utils;
using Autodesk.Revit.DB;
using Autodesk.Revit.DB.Electrical;
using Autodesk.Revit.DB.Mechanical;
using Autodesk.Revit.DB.Plumbing;
using Autodesk.Revit.DB.Structure;
using System;
using ErrorDefinitions = Autodesk.Inventor.RFATranslator.Translate.Component.ErrorDefinitions;

namespace Autodesk.Inventor.RFATranslator.Translate.RevitServer.Creators
{
    /// <summary>
    /// Implements IConnectorLocationCreator for face-referenced locations; it keeps no state beyond
    /// the three collaborators supplied to the constructor.
    /// </summary>
    internal class ReferencedConnectorLocationCreator : IConnectorLocationCreator
    {
        /// <summary>
        /// Revit object factory created for creating Revit elements.
        /// </summary>
        private IRevitObjectFactory _revitObjectFactory;
        /// <summary>
        /// Revit matching manager, to match imported elements to exisitng elements.
        /// </summary>
        private IRevitMatchingManager _revitMatchingManager;
        /// <summary>
        /// Log writer for exception handling.
        /// </summary>
        private ICreatorLogWriter _logWriter;

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="revitObjectFactory">Revit object factory object.</param>
        /// <param name="revitMatchingManager">Revit matching manager, to match imported elements to exisitng elements.</param>
        /// <param name="logWriter">Log writer for exception handling.</param> 
        public ReferencedConnectorLocationCreator(IRevitObjectFactory revitObjectFactory,
                                                  IRevitMatchingManager revitMatchingManager,
                                                  ICreatorLogWriter logWriter)
        {
            _revitObjectFactory = revitObjectFactory;
            _revitMatchingManager = revitMatchingManager;
            _logWriter = logWriter;
        }


        /// <summary>
        /// Creates the Revit ConnectorElement corresponding to imported connector.
        /// </summary>
        /// <param name="bimConnector">Imported connector.</param>
        /// <returns>Corresponding Revit ConnectorElement.</returns>
        public ConnectorElement Create(BIMConnector bimConnector)
        {
            // The as-cast filters by location kind: any other location type, such as an absolute
            // one, gives null here and is rejected before any matching or Revit work is done.
            BIMConnector.ReferencedConnectorLocation revitConnectorLocation = bimConnector.Definition.ConnectorLocation as BIMConnector.ReferencedConnectorLocation;
            if (revitConnectorLocation == null)
            {
                // This ArgumentException is thrown outside the try block, so unlike the
                // ConnectorCreatorException cases below it is not reported to the log writer.
                throw new ArgumentException("wrong connector location data");
            }
            
            // Both are declared before the try block; the edge stays null unless the face has two
            // or more loops, and a null edge is passed on to the factory as is.
            global::Autodesk.Revit.DB.PlanarFace revitPlanarFace = null;
            Edge revitEdgeForLocation = null;
            try
            {
                //Match face.
                Component.PlanarFace revitImportedFace = revitConnectorLocation.FaceLocation;
                // The matcher can return null or a face of another geometric kind; both cases
                // leave revitPlanarFace null and end in the FaceMatchingFails error below.
                Face revitMatchingFace = _revitMatchingManager.GetMatchedFace(revitImportedFace);
                if (revitMatchingFace != null)
                {
                    revitPlanarFace = revitMatchingFace as global::Autodesk.Revit.DB.PlanarFace;
                }
                if (revitPlanarFace == null)
                {
                    throw new ConnectorCreatorException("Face Matching fails.", ErrorDefinitions.ErrorCode.FaceMatchingFails);
                }

                //Get edge. The edge in the location is valid only when there are at least two edge loops on the planar face.
                if (revitPlanarFace.EdgeLoops.Size >= 2)
                {
                    // This is reached only when EdgeLoops.Size is 2 or more; a face bounded by a
                    // single outer loop has Size 1, so no edge is looked up and the connector is
                    // placed with a null edge.
                    revitEdgeForLocation = _revitMatchingManager.GetMatchedEdgeOnPlanarFace(revitConnectorLocation.EdgeOnLoopLocation,
                                                                                            revitPlanarFace);
                }
                
                ConnectorElement revitConnectorElement = null;

                // Five definition types are handled; any other value raises
                // ConnectorCreatorUnknownConnectorType, which the catch below logs like the other
                // creation errors.
                switch (bimConnector.DefinitionType)
                {
                    case BIMConnector.BIMConnectorDefinitionType.CableTray:
                        revitConnectorElement = CreateCableTrayConnector(bimConnector, revitPlanarFace, revitEdgeForLocation);
                        break;
                    case BIMConnector.BIMConnectorDefinitionType.Conduit:
                        revitConnectorElement = CreateConduitConnector(bimConnector, revitPlanarFace, revitEdgeForLocation);
                        break;
                    case BIMConnector.BIMConnectorDefinitionType.MechanicalConnector:
                        revitConnectorElement = CreateElectricalConnector(bimConnector, revitPlanarFace, revitEdgeForLocation);
                        break;
                    case BIMConnector.BIMConnectorDefinitionType.MechanicalDuct:
                        revitConnectorElement = CreateDuctConnector(bimConnector, revitPlanarFace, revitEdgeForLocation);
                        break;
                    case BIMConnector.BIMConnectorDefinitionType.PlumbingPipe:
                        revitConnectorElement = CreatePipeConnector(bimConnector, revitPlanarFace, revitEdgeForLocation);
                        break;
                    default:
                        throw new ConnectorCreatorException("Unknown connector type", ErrorDefinitions.ErrorCode.ConnectorCreatorUnknownConnectorType);
                }

                //Set connector direction.
                SetConnectorDirection(revitConnectorElement, revitConnectorLocation.Direction);

                // SetConnectorDirection has already run at this point; an ApplicationException
                // raised by its flip is not a ConnectorCreatorException, so it passes through the
                // catch below without being logged.
                return revitConnectorElement;
            }
            catch (ConnectorCreatorException ex)
            {
                // This logs missing-face, unknown-type and wrapped API errors under the imported
                // connector's id; the bare throw then rethrows the same exception object to the
                // caller.
                _logWriter.ReportError(bimConnector.Id, ex.ErrorCode, ex.Message);
                throw;
            }
        }

        /// <summary>
        /// Creates Revit CableTrayConnector.
        /// </summary>
        /// <param name="bimConnector">Imported connector.</param>
        /// <param name="revitPlanarFace">Revit PlanarFace object.</param>
        /// <param name="revitEdgeForLocation">Revit Edge object.</param>
        /// <returns>Created Revit CableTrayConnector.</returns>
        private ConnectorElement CreateCableTrayConnector(BIMConnector bimConnector, global::Autodesk.Revit.DB.PlanarFace revitPlanarFace, Edge revitEdgeForLocation)
        {
            // Each helper wraps both TransactionFailException and Revit ApplicationException in
            // ConnectorCreatorException, keeping the original as the inner exception; every such
            // error carries the code ConnectorCreatorUnknownConnectorType.
            try
            {
                // A cable tray connector needs only the face reference and the optional edge, with
                // no system type.
                return _revitObjectFactory.NewCableTrayConnector(revitPlanarFace.Reference, revitEdgeForLocation);
            }
            catch (TransactionFailException ex)
            {
                throw new ConnectorCreatorException("Failed to create CableTrayConnector by Revit API.", ex, ErrorDefinitions.ErrorCode.ConnectorCreatorUnknownConnectorType);
            }
            catch (global::Autodesk.Revit.Exceptions.ApplicationException ex)
            {
                throw new ConnectorCreatorException("Failed to create CableTrayConnector by Revit API.", ex, ErrorDefinitions.ErrorCode.ConnectorCreatorUnknownConnectorType);
            }
        }

        /// <summary>
        /// Creates Revit ConduitConnector.
        /// </summary>
        /// <param name="bimConnector">Imported connector.</param>
        /// <param name="revitPlanarFace">Revit PlanarFace object.</param>
        /// <param name="revitEdgeForLocation">Revit Edge object.</param>
        /// <returns>Created Revit ConduitConnector.</returns>
        private ConnectorElement CreateConduitConnector(BIMConnector bimConnector, global::Autodesk.Revit.DB.PlanarFace revitPlanarFace, Edge revitEdgeForLocation)
        {
            try
            {
                // Like the cable tray case, a conduit connector takes only the face reference and
                // the optional edge.
                return _revitObjectFactory.NewConduitConnector(revitPlanarFace.Reference, revitEdgeForLocation);
            }
            catch (TransactionFailException ex)
            {
                throw new ConnectorCreatorException("Failed to create ConduitConnector by Revit API.", ex, ErrorDefinitions.ErrorCode.ConnectorCreatorUnknownConnectorType);
            }
            catch (global::Autodesk.Revit.Exceptions.ApplicationException ex)
            {
                throw new ConnectorCreatorException("Failed to create ConduitConnector by Revit API.", ex, ErrorDefinitions.ErrorCode.ConnectorCreatorUnknownConnectorType);
            }
        }

        /// <summary>
        /// Creates Revit DuctConnector.
        /// </summary>
        /// <param name="bimConnector">Imported connector.</param>
        /// <param name="revitPlanarFace">Revit PlanarFace object.</param>
        /// <param name="revitEdgeForLocation">Revit Edge object.</param>
        /// <returns>Created Revit DuctConnector.</returns>
        private ConnectorElement CreateDuctConnector(BIMConnector bimConnector, global::Autodesk.Revit.DB.PlanarFace revitPlanarFace, Edge revitEdgeForLocation)
        {
            try
            {
                // For the MechanicalDuct type the definition is expected to be a duct definition;
                // its system type and connector shape are mapped to Revit enums by the static
                // helpers on ConnectorCreator.
                BIMConnector.BIMDuctConnectorDefinition bimDuctDefinition = bimConnector.Definition as BIMConnector.BIMDuctConnectorDefinition;
                DuctSystemType systemType = ConnectorCreator.GetRevitDuctSystemType(bimDuctDefinition.SystemType);
                ConnectorProfileType profileShape = ConnectorCreator.GetRevitConnectorProfileShape(bimDuctDefinition.ConnectorShape);

                return _revitObjectFactory.NewDuctConnector(systemType, profileShape, revitPlanarFace.Reference, revitEdgeForLocation);
            }
            catch (TransactionFailException ex)
            {
                throw new ConnectorCreatorException("Failed to create DuctConnector by Revit API.", ex, ErrorDefinitions.ErrorCode.ConnectorCreatorUnknownConnectorType);
            }
            catch (global::Autodesk.Revit.Exceptions.ApplicationException ex)
            {
                throw new ConnectorCreatorException("Failed to create DuctConnector by Revit API.", ex, ErrorDefinitions.ErrorCode.ConnectorCreatorUnknownConnectorType);
            }
        }

        /// <summary>
        /// Creates Revit ElectricalConnector.
        /// </summary>
        /// <param name="bimConnector">Imported connector.</param>
        /// <param name="revitPlanarFace">Revit PlanarFace object.</param>
        /// <param name="revitEdgeForLocation">Revit Edge object.</param>
        /// <returns>Created Revit ElectricalConnector.</returns>
        private ConnectorElement CreateElectricalConnector(BIMConnector bimConnector, global::Autodesk.Revit.DB.PlanarFace revitPlanarFace, Edge revitEdgeForLocation)
        {
            try
            {
                // For the MechanicalConnector type the definition is expected to be an electrical
                // definition; only its system type is mapped before the factory call.
                ElectricalSystemType systemType = ConnectorCreator.GetRevitElectricalSystemType(
                                                    (bimConnector.Definition as BIMConnector.BIMElectricalConnectorDefinition).SystemType);

                return _revitObjectFactory.NewElectricalConnector(systemType, revitPlanarFace.Reference, revitEdgeForLocation);
            }
            catch (TransactionFailException ex)
            {
                throw new ConnectorCreatorException("Failed to create ElectricalConnector by Revit API.", ex, ErrorDefinitions.ErrorCode.ConnectorCreatorUnknownConnectorType);
            }
            catch (global::Autodesk.Revit.Exceptions.ApplicationException ex)
            {
                throw new ConnectorCreatorException("Failed to create ElectricalConnector by Revit API.", ex, ErrorDefinitions.ErrorCode.ConnectorCreatorUnknownConnectorType);
            }
        }

        /// <summary>
        /// Creates Revit PipeConnector.
        /// </summary>
        /// <param name="bimConnector">Imported connector.</param>
        /// <param name="revitPlanarFace">Revit PlanarFace object.</param>
        /// <param name="revitEdgeForLocation">Revit Edge object.</param>
        /// <returns>Created Revit PipeConnector.</returns>
        private ConnectorElement CreatePipeConnector(BIMConnector bimConnector, global::Autodesk.Revit.DB.PlanarFace revitPlanarFace, Edge revitEdgeForLocation)
        {
            try
            {
                // For the PlumbingPipe type the definition is expected to be a pipe definition,
                // whose system type is mapped to the Revit PipeSystemType.
                PipeSystemType systemType = ConnectorCreator.GetRevitPipeSystemType(
                                                    (bimConnector.Definition as BIMConnector.BIMPipeConnectorDefinition).SystemType);

                return _revitObjectFactory.NewPipeConnector(systemType, revitPlanarFace.Reference, revitEdgeForLocation);
            }
            catch (TransactionFailException ex)
            {
                throw new ConnectorCreatorException("Failed to create PipeConnector by Revit API.", ex, ErrorDefinitions.ErrorCode.ConnectorCreatorUnknownConnectorType);
            }
            catch (global::Autodesk.Revit.Exceptions.ApplicationException ex)
            {
                throw new ConnectorCreatorException("Failed to create PipeConnector by Revit API.", ex, ErrorDefinitions.ErrorCode.ConnectorCreatorUnknownConnectorType);
            }
        }

        /// <summary>
        /// Sets the direction of the imported connector to the Revit ConnectorElement if necessary.
        /// </summary>
        /// <param name="connectorElement">Revit ConnectorElement.</param>
        /// <param name="directionToSet">Direction binding to the imported connector.</param>
        private void SetConnectorDirection(ConnectorElement connectorElement, Vector directionToSet)
        {
            // The direction Revit assigned on creation is read before any change, so it can be
            // compared with the imported direction.
            XYZ revitConnectorDirection = connectorElement.Direction;
            XYZ revitConnectorDirectionToSet = _revitObjectFactory.NewXYZ(directionToSet.X, directionToSet.Y, directionToSet.Z);

            //If the direction of Revit connector does not match the direction binds on the imported connector,
            //we flip the direction, otherwise return.
            if (revitConnectorDirectionToSet.DotProduct(revitConnectorDirection) > 0)
            {
                // A positive dot product means the two directions are less than 90 degrees apart.
                // For example, (0,0,1)·(0,0.6,0.8) = 0.8, so the method returns here. A
                // perpendicular pair (0) or an opposite pair (-1) falls through to the flip.
                return;
            }
            else
            {
                // The flip gets its own named transaction, because Revit allows model changes only
                // while a transaction is open; it is committed through the factory under that same
                // name.
                Transaction flipConnectorTransaction = _revitObjectFactory.NewTransaction("Flip connector direction");
                flipConnectorTransaction.Start();

                try
                {
                    connectorElement.FlipDirection();

                    _revitObjectFactory.CommitTransaction(flipConnectorTransaction, flipConnectorTransaction.GetName());
                }
                catch (global::Autodesk.Revit.Exceptions.ApplicationException)
                {
                    // Rolling back discards the open flip transaction before the exception is
                    // rethrown to Create.
                    flipConnectorTransaction.RollBack();
                    throw;
                }
            }
        }
    }
}
