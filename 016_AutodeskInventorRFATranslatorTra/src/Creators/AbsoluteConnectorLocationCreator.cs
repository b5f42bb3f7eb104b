using Autodesk.Inventor.RFATranslator.Translate.Component;
using Autodesk.Inventor.RFATranslator.Translate.RevitServer.Utils;
using Autodesk.Revit.DB;
using Autodesk.Revit.DB.Electrical;
using Autodesk.Revit.DB.Mechanical;
using Autodesk.Revit.DB.Plumbing;
using ApplicationException = Autodesk.Revit.Exceptions.ApplicationException;
using System;
using ErrorDefinitions = Autodesk.Inventor.RFATranslator.Translate.Component.ErrorDefinitions;

namespace Autodesk.Inventor.RFATranslator.Translate.RevitServer.Creators
{
    /// <summary>
    /// Connector location creator class.
    /// </summary>
    internal class AbsoluteConnectorLocationCreator : IConnectorLocationCreator
    {
        /// <summary>
        /// Revit object factory, to create Revit element.
        /// </summary>
        private IRevitObjectFactory _revitObjectFactory;

        /// <summary>
        /// Matrix creator to create Transform from Matrix.
        /// </summary>
        private IMatrixCreator _matrixCreator;

        /// <summary>
        /// CreatorLogWriter, to write creator log.
        /// </summary>
        private ICreatorLogWriter _logWriter;

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="revitObjectFactory">Revit object factory, to create Revit element.</param>
        /// <param name="matrixCreator">Matrix creator to create Transform from Matrix.</param>
        /// <param name="logWriter">CreatorLogWriter, to write creator log.</param>
        public AbsoluteConnectorLocationCreator(IRevitObjectFactory revitObjectFactory, 
                                                IMatrixCreator matrixCreator,
                                                ICreatorLogWriter logWriter)
        {
            _revitObjectFactory = revitObjectFactory;
            _matrixCreator = matrixCreator;
            _logWriter = logWriter;
        }

        /// <summary>
        /// Creates the corresponding Revit ConnectorElement of the imported connector in Revit.
        /// </summary>
        /// <param name="bimConnector">Imported connector.</param>
        /// <returns>Revit ConnectorElement.</returns>
        /// <exception cref="ArgumentException">Thrown when the connector location of the imported connector is not of Absolute location type.</exception>
        /// <exception cref="ConnectorCreatorException">Thrown when the corresponding Revit ConnectorElement fails to create.</exception>
        public ConnectorElement Create(BIMConnector bimConnector)
        {
            // Only absolute locations are accepted; anything else is rejected before logging
            // applies, so this case never reaches the creator log.
            BIMConnector.AbsoluteConnectorLocation revitConnectorLocation = bimConnector.Definition.ConnectorLocation as BIMConnector.AbsoluteConnectorLocation;
            if (revitConnectorLocation == null)
            {
                throw new ArgumentException("wrong connector location data");
            }

            try
            {
                //Initial data.
                Vector directionOfConnector = revitConnectorLocation.Direction;
                Component.Point originOfConnector = revitConnectorLocation.Origin;
                // The direction and origin are copied component by component into Revit XYZ values
                // without scaling or normalizing.
                XYZ revitDirection = _revitObjectFactory.NewXYZ(directionOfConnector.X, directionOfConnector.Y, directionOfConnector.Z);
                XYZ revitOrigin = _revitObjectFactory.NewXYZ(originOfConnector.X, originOfConnector.Y, originOfConnector.Z);
                //Create base cylinder.
                ConnectorExtrusion connectorExtrusion = new ConnectorExtrusion(_revitObjectFactory);
                // The default Matrix is taken as the identity, so the base cylinder is built at
                // the imported origin in the document's own coordinates.
                Matrix trivialMatrix = new Matrix();
                Transform trivialTransform = _matrixCreator.Create(trivialMatrix);
                // The connector is hosted on a newly built cylinder face rather than a matched
                // model face, because an absolute location has no face to refer to.
                Face baseCylinder = connectorExtrusion.CreateBaseCylinder(-1, revitDirection, revitOrigin, trivialTransform);

                // Each case of the switch either assigns this or throws, so the method never
                // returns null.
                ConnectorElement revitConnectorElement = null;

                switch (bimConnector.DefinitionType)
                {
                    case BIMConnector.BIMConnectorDefinitionType.CableTray:
                        revitConnectorElement = CreateCableTrayConnector(bimConnector, baseCylinder);
                        break;
                    case BIMConnector.BIMConnectorDefinitionType.Conduit:
                        revitConnectorElement = CreateConduitConnector(bimConnector, baseCylinder);
                        break;
                    case BIMConnector.BIMConnectorDefinitionType.MechanicalConnector:
                        // MechanicalConnector types are created as electrical connectors and need
                        // an electrical definition.
                        revitConnectorElement = CreateElectricalConnector(bimConnector, baseCylinder);
                        break;
                    case BIMConnector.BIMConnectorDefinitionType.MechanicalDuct:
                        revitConnectorElement = CreateDuctConnector(bimConnector, baseCylinder);
                        break;
                    case BIMConnector.BIMConnectorDefinitionType.PlumbingPipe:
                        revitConnectorElement = CreatePipeConnector(bimConnector, baseCylinder);
                        break;
                    default:
                        // Unknown types are logged by the catch below and rethrown.
                        throw new ConnectorCreatorException("Unknown connector type", ErrorDefinitions.ErrorCode.ConnectorCreatorUnknownConnectorType);
                }

                return revitConnectorElement;
            }
            catch (ConnectorCreatorException ex)
            {
                // No direction flip follows in this class; the connector direction comes only from
                // the direction used to build the cylinder.
                _logWriter.ReportError(bimConnector.Id, ex.ErrorCode, ex.Message);
                throw;
            }
        }

        /// <summary>
        /// Method to create Revit CableTrayConnector.
        /// </summary>
        /// <param name="bimConnector">BIM connector.</param>
        /// <param name="face">Cylindrical face for connector creation.</param>
        /// <returns>The created CableTrayConnector.</returns>
        /// <exception cref="ConnectorCreatorException">Thrown when failed to create Revit CableTrayConnector.</exception>
        private ConnectorElement CreateCableTrayConnector(BIMConnector bimConnector, Face face)
        {
            try
            {
                // No edge is passed, because the generated cylinder has no matched edge for
                // placing the connector.
                return _revitObjectFactory.NewCableTrayConnector(face.Reference, null);
            }
            catch (TransactionFailException ex)
            {
                throw new ConnectorCreatorException("Failed to create CableTrayConnector by Revit API.", ex, ErrorDefinitions.ErrorCode.ConnectorCreatorUnknownConnectorType);
            }
            catch (ApplicationException ex)
            {
                throw new ConnectorCreatorException("Failed to create CableTrayConnector by Revit API.", ex, ErrorDefinitions.ErrorCode.ConnectorCreatorUnknownConnectorType);
            }
        }

        /// <summary>
        /// Method to create Revit ConduitConnector.
        /// </summary>
        /// <param name="bimConnector">BIM connector.</param>
        /// <param name="face">Cylindrical face for connector creation.</param>
        /// <returns>The created ConduitConnector.</returns>
        /// <exception cref="ConnectorCreatorException">Thrown when failed to create Revit ConduitConnector.</exception>
        private ConnectorElement CreateConduitConnector(BIMConnector bimConnector, Face face)
        {
            try
            {
                return _revitObjectFactory.NewConduitConnector(face.Reference, null);
            }
            catch (TransactionFailException ex)
            {
                throw new ConnectorCreatorException("Failed to create ConduitConnector by Revit API.", ex, ErrorDefinitions.ErrorCode.ConnectorCreatorUnknownConnectorType);
            }
            catch (ApplicationException ex)
            {
                throw new ConnectorCreatorException("Failed to create ConduitConnector by Revit API.", ex, ErrorDefinitions.ErrorCode.ConnectorCreatorUnknownConnectorType);
            }
        }

        /// <summary>
        /// Method to create Revit DuctConnector.
        /// </summary>
        /// <param name="bimConnector">BIM connector.</param>
        /// <param name="face">Cylindrical face for connector creation.</param>
        /// <returns>The created DuctConnector.</returns>
        /// <exception cref="ConnectorCreatorException">Thrown when failed to create Revit DuctConnector.</exception>
        private ConnectorElement CreateDuctConnector(BIMConnector bimConnector, Face face)
        {
            try
            {
                // A definition that is not a duct definition makes this cast null, and the
                // property read then throws NullReferenceException, which escapes these catches
                // unlogged.
                BIMConnector.BIMDuctConnectorDefinition bimDuctDefinition = bimConnector.Definition as BIMConnector.BIMDuctConnectorDefinition;
                DuctSystemType systemType = ConnectorCreator.GetRevitDuctSystemType(bimDuctDefinition.SystemType);
                ConnectorProfileType profileShape = ConnectorCreator.GetRevitConnectorProfileShape(bimDuctDefinition.ConnectorShape);

                return _revitObjectFactory.NewDuctConnector(systemType, profileShape, face.Reference, null);
            }
            catch (TransactionFailException ex)
            {
                throw new ConnectorCreatorException("Failed to create DuctConnector by Revit API.", ex, ErrorDefinitions.ErrorCode.ConnectorCreatorUnknownConnectorType);
            }
            catch (ApplicationException ex)
            {
                throw new ConnectorCreatorException("Failed to create DuctConnector by Revit API.", ex, ErrorDefinitions.ErrorCode.ConnectorCreatorUnknownConnectorType);
            }
        }

        /// <summary>
        /// Method to create Revit ElectricalConnector.
        /// </summary>
        /// <param name="bimConnector">BIM connector.</param>
        /// <param name="face">Cylindrical face for connector creation.</param>
        /// <returns>The created ElectricalConnector.</returns>
        /// <exception cref="ConnectorCreatorException">Thrown when failed to create Revit ElectricalConnector.</exception>
        private ConnectorElement CreateElectricalConnector(BIMConnector bimConnector, Face face)
        {
            try
            {
                // The definition is assumed to be electrical; another type makes the cast null and
                // fails outside the handled exceptions.
                ElectricalSystemType systemType = ConnectorCreator.GetRevitElectricalSystemType(
                                                    (bimConnector.Definition as BIMConnector.BIMElectricalConnectorDefinition).SystemType);

                return _revitObjectFactory.NewElectricalConnector(systemType, face.Reference, null);
            }
            catch (TransactionFailException ex)
            {
                throw new ConnectorCreatorException("Failed to create ElectricalConnector by Revit API.", ex, ErrorDefinitions.ErrorCode.ConnectorCreatorUnknownConnectorType);
            }
            catch (ApplicationException ex)
            {
                throw new ConnectorCreatorException("Failed to create ElectricalConnector by Revit API.", ex, ErrorDefinitions.ErrorCode.ConnectorCreatorUnknownConnectorType);
            }
        }

        /// <summary>
        /// Method to create Revit PipeConnector.
        /// </summary>
        /// <param name="bimConnector">BIM connector.</param>
        /// <param name="face">Cylindrical face for connector creation.</param>
        /// <returns>The created PipeConnector.</returns>
        /// <exception cref="ConnectorCreatorException">Thrown when failed to create Revit PipeConnector.</exception>
        private ConnectorElement CreatePipeConnector(BIMConnector bimConnector, Face face)
        {
            try
            {
                // The definition is assumed to be a pipe definition, under the same null-cast rule
                // as the other typed definitions.
                PipeSystemType systemType = ConnectorCreator.GetRevitPipeSystemType(
                                                    (bimConnector.Definition as BIMConnector.BIMPipeConnectorDefinition).SystemType);

                return _revitObjectFactory.NewPipeConnector(systemType, face.Reference, null);
            }
            catch (TransactionFailException ex)
            {
                throw new ConnectorCreatorException("Failed to create PipeConnector by Revit API.", ex, ErrorDefinitions.ErrorCode.ConnectorCreatorUnknownConnectorType);
            }
            catch (ApplicationException ex)
            {
                throw new ConnectorCreatorException("Failed to create PipeConnector by Revit API.", ex, ErrorDefinitions.ErrorCode.ConnectorCreatorUnknownConnectorType);
            }
        }
    }
}
