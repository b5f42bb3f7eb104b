/*
 * Turns a translated BIM connector description into a Revit family ConnectorElement. Create first
 * asks the connector location creator for a placed element. It then routes on DefinitionType to
 * one of five domain helpers. Each helper may tie size parameters to family parameters found
 * through the element manager, then registers the element under the BIM connector id. The duct,
 * pipe and electrical helpers then write domain parameters inside one Revit transaction, rolled
 * back on a Revit ApplicationException. The static mapping methods turn BIM enums into the Revit
 * values those writes need, and helper failures reach Create as ConnectorCreatorException, which
 * it logs and rethrows.
 */
using System;
using Autodesk.Inventor.RFATranslator.Translate.Component;
using Autodesk.Inventor.RFATranslator.Translate.RevitServer.Utils;
using Autodesk.Revit.Exceptions;
using ApplicationException = Autodesk.Revit.Exceptions.ApplicationException;
using ErrorDefinitions = Autodesk.Inventor.RFATranslator.Translate.Component.ErrorDefinitions;

namespace Autodesk.Inventor.RFATranslator.Translate.RevitServer.Creators
{
    /// <summary>
    /// One instance holds its collaborators for its whole life and can build any number of
    /// connectors; no per-connector state is kept in fields, so each Create call depends only on
    /// its argument and on what the collaborators hold.
    /// </summary>
    internal class ConnectorCreator : IConnectorCreator
    {
        #region Class Member Variables

        /// <summary>
        /// Produces the placed ConnectorElement that every domain helper then configures; Create
        /// calls it before choosing the domain.
        /// </summary>
        private IConnectorLocationCreator _connectorLocationCreator = null;
        /// <summary>
        /// Used for Revit geometry objects, rotations, transactions and load classifications; it is
        /// also what commits the parameter transactions.
        /// </summary>
        private IRevitObjectFactory _revitObjectFactory = null;
        /// <summary>
        /// Looks up family parameters by BIM parameter id and records each finished connector
        /// element under its BIM connector id.
        /// </summary>
        private IRevitElementManager _revitElementManager = null;
        /// <summary>
        /// Stored by the constructor, but no method in this class reads it.
        /// </summary>
        private IRevitMatchingManager _revitMatchingManager = null;
        /// <summary>
        /// Binds a connector's built-in size parameters (height, width, diameter) to family
        /// parameters, so the connector size follows the family parameter.
        /// </summary>
        private IRevitParameterUtil _revitParameterUtil = null;
        /// <summary>
        /// Receives the connector id, error code and message when Create catches a
        /// ConnectorCreatorException.
        /// </summary>
        private ICreatorLogWriter _logWriter = null;
        #endregion

        #region Public Static Methods
        /// <summary>
        /// Get revit shape of connector
        /// </summary>
        /// <param name="bimConnectorShape"></param>
        /// <returns></returns>
        public static Autodesk.Revit.DB.ConnectorProfileType GetRevitConnectorProfileShape(
                    Component.BIMConnector.BIMConnectorShape bimConnectorShape)
        {
            // Maps the BIM profile shape one to one; any value outside the three listed shapes
            // falls back to Rectangular rather than throwing.
            switch (bimConnectorShape)
            {
                case Component.BIMConnector.BIMConnectorShape.Round:
                    return Autodesk.Revit.DB.ConnectorProfileType.Round;
                case Component.BIMConnector.BIMConnectorShape.Oval:
                    return Autodesk.Revit.DB.ConnectorProfileType.Oval;
                case Component.BIMConnector.BIMConnectorShape.Rectangular:
                    return Autodesk.Revit.DB.ConnectorProfileType.Rectangular;
                default:
                    return Autodesk.Revit.DB.ConnectorProfileType.Rectangular;
            }
        }
        /// <summary>
        /// Get flow direction of connector
        /// </summary>
        /// <param name="bimFlowDirection"></param>
        /// <returns></returns>
        public static Autodesk.Revit.DB.FlowDirectionType GetRevitFlowDirection(
                        Component.BIMConnector.BIMFlowDirection bimFlowDirection)
        {
            // Used for both duct and pipe flow direction parameters; values other than In, Out and
            // Bidirectional become Bidirectional.
            switch (bimFlowDirection)
            {
                case Component.BIMConnector.BIMFlowDirection.Bidirectional:
                    return Autodesk.Revit.DB.FlowDirectionType.Bidirectional;
                case Component.BIMConnector.BIMFlowDirection.In:
                    return Autodesk.Revit.DB.FlowDirectionType.In;
                case Component.BIMConnector.BIMFlowDirection.Out:
                    return Autodesk.Revit.DB.FlowDirectionType.Out;
                default:
                    return Autodesk.Revit.DB.FlowDirectionType.Bidirectional;
            }
        }

        /// <summary>
        /// Get Duct system type
        /// </summary>
        /// <param name="bimDuctSystemType"></param>
        /// <returns></returns>
        public static Autodesk.Revit.DB.Mechanical.DuctSystemType GetRevitDuctSystemType(
                                   Component.BIMConnector.BIMDuctSystemType bimDuctSystemType)
        {
            // Exhaust, Other, Return and Supply map to the Revit air system types of the same
            // meaning; Undefined and any unlisted value both give UndefinedSystemType.
            switch (bimDuctSystemType)
            {
                case Component.BIMConnector.BIMDuctSystemType.Exhaust:
                    return Autodesk.Revit.DB.Mechanical.DuctSystemType.ExhaustAir;
                case Component.BIMConnector.BIMDuctSystemType.Other:
                    return Autodesk.Revit.DB.Mechanical.DuctSystemType.OtherAir;
                case Component.BIMConnector.BIMDuctSystemType.Return:
                    return Autodesk.Revit.DB.Mechanical.DuctSystemType.ReturnAir;
                case Component.BIMConnector.BIMDuctSystemType.Supply:
                    return Autodesk.Revit.DB.Mechanical.DuctSystemType.SupplyAir;
                case Component.BIMConnector.BIMDuctSystemType.Undefined:
                    return Autodesk.Revit.DB.Mechanical.DuctSystemType.UndefinedSystemType;
                default:
                    return Autodesk.Revit.DB.Mechanical.DuctSystemType.UndefinedSystemType;
            }
        }

        /// <summary>
        /// Get duct flow configuration type
        /// </summary>
        /// <param name="bimDuctFlowConfig"></param>
        /// <returns></returns>
        public static Autodesk.Revit.DB.Mechanical.DuctFlowConfigurationType GetRevitDuctFlowConfiguration(
                    Component.BIMConnector.BIMDuctFlowConfiguration bimDuctFlowConfig)
        {
            // Uninitialized maps to Preset, while an unlisted value maps to Specified, so the two
            // "no usable value" paths do not give the same Revit setting.
            switch (bimDuctFlowConfig)
            {
                case Component.BIMConnector.BIMDuctFlowConfiguration.Uninitialized:
                    return Autodesk.Revit.DB.Mechanical.DuctFlowConfigurationType.Preset;
                case Component.BIMConnector.BIMDuctFlowConfiguration.Calculated:
                    return Autodesk.Revit.DB.Mechanical.DuctFlowConfigurationType.Calculated;
                case Component.BIMConnector.BIMDuctFlowConfiguration.Specified:
                    return Autodesk.Revit.DB.Mechanical.DuctFlowConfigurationType.Specified;
                default:
                    return Autodesk.Revit.DB.Mechanical.DuctFlowConfigurationType.Specified;
            }
        }

        /// <summary>
        /// Get duct loss method type
        /// </summary>
        /// <param name="bimDuctLossMethod"></param>
        /// <returns></returns>
        public static Autodesk.Revit.DB.Mechanical.DuctLossMethodType GetRevitDuctLossMethod(
                    Component.BIMConnector.BIMDuctLossMethodType bimDuctLossMethod)
        {
            // Undefined and any unlisted value give NoLoss; the result is cast to int when written
            // to the duct loss method parameter.
            switch (bimDuctLossMethod)
            {
                case Component.BIMConnector.BIMDuctLossMethodType.Undefined:
                    return Autodesk.Revit.DB.Mechanical.DuctLossMethodType.NoLoss;
                case Component.BIMConnector.BIMDuctLossMethodType.Coefficient:
                    return Autodesk.Revit.DB.Mechanical.DuctLossMethodType.LossCoefficient;
                case Component.BIMConnector.BIMDuctLossMethodType.PressureDrop:
                    return Autodesk.Revit.DB.Mechanical.DuctLossMethodType.PressureDrop;
                default:
                    return Autodesk.Revit.DB.Mechanical.DuctLossMethodType.NoLoss;
            }
        }

        /// <summary>
        /// Get electrical system type
        /// </summary>
        /// <param name="bimElectricalSystemType"></param>
        /// <returns></returns>
        public static Autodesk.Revit.DB.Electrical.ElectricalSystemType GetRevitElectricalSystemType(
                    Component.BIMConnector.BIMElectricalSystemType bimElectricalSystemType)
        {
            // PowerCircuit maps to PowerUnBalanced, not to a same-named Revit member; anything not
            // listed, including an undefined BIM value, becomes UndefinedSystemType.
            switch (bimElectricalSystemType)
            {
                case Component.BIMConnector.BIMElectricalSystemType.Communication:
                    return Autodesk.Revit.DB.Electrical.ElectricalSystemType.Communication;
                case Component.BIMConnector.BIMElectricalSystemType.Controls:
                    return Autodesk.Revit.DB.Electrical.ElectricalSystemType.Controls;
                case Component.BIMConnector.BIMElectricalSystemType.Data:
                    return Autodesk.Revit.DB.Electrical.ElectricalSystemType.Data;
                case Component.BIMConnector.BIMElectricalSystemType.FireAlarm:
                    return Autodesk.Revit.DB.Electrical.ElectricalSystemType.FireAlarm;
                case Component.BIMConnector.BIMElectricalSystemType.NurseCall:
                    return Autodesk.Revit.DB.Electrical.ElectricalSystemType.NurseCall;
                case Component.BIMConnector.BIMElectricalSystemType.PowerBalanced:
                    return Autodesk.Revit.DB.Electrical.ElectricalSystemType.PowerBalanced;
                case Component.BIMConnector.BIMElectricalSystemType.PowerCircuit:
                    return Autodesk.Revit.DB.Electrical.ElectricalSystemType.PowerUnBalanced;
                case Component.BIMConnector.BIMElectricalSystemType.Security:
                    return Autodesk.Revit.DB.Electrical.ElectricalSystemType.Security;
                case Component.BIMConnector.BIMElectricalSystemType.Telephone:
                    return Autodesk.Revit.DB.Electrical.ElectricalSystemType.Telephone;
                default:
                    return Autodesk.Revit.DB.Electrical.ElectricalSystemType.UndefinedSystemType;
            }
        }

        /// <summary>
        /// Get electrical power factor state type
        /// </summary>
        /// <param name="bimElectricalPowerFactorState"></param>
        /// <returns></returns>
        public static Autodesk.Revit.DB.Electrical.PowerFactorStateType GetRevitElectricalPowerFactorStateType(
                    Component.BIMConnector.BIMElectricalPowerFactorState bimElectricalPowerFactorState)
        {
            // Only Lagging maps to Lagging; every other value, listed or not, gives
            // LeadingOrNotSpecified.
            switch (bimElectricalPowerFactorState)
            {
                case Component.BIMConnector.BIMElectricalPowerFactorState.LeadingOrNotSpecified:
                    return Autodesk.Revit.DB.Electrical.PowerFactorStateType.LeadingOrNotSpecified;
                case Component.BIMConnector.BIMElectricalPowerFactorState.Lagging:
                    return Autodesk.Revit.DB.Electrical.PowerFactorStateType.Lagging;
                default:
                    return Autodesk.Revit.DB.Electrical.PowerFactorStateType.LeadingOrNotSpecified;
            }
        }

        /// <summary>
        /// Get pipe system type
        /// </summary>
        /// <param name="bimPipeSystemType"></param>
        /// <returns></returns>
        public static Autodesk.Revit.DB.Plumbing.PipeSystemType GetRevitPipeSystemType(
                    Component.BIMConnector.BIMPipeSystemType bimPipeSystemType)
        {
            // The two hydronic members swap word order between the enums (HydronicReturn to
            // ReturnHydronic, HydronicSupply to SupplyHydronic); Undefined and unlisted values
            // give UndefinedSystemType.
            switch (bimPipeSystemType)
            {
                case Component.BIMConnector.BIMPipeSystemType.DomesticColdWater:
                    return Autodesk.Revit.DB.Plumbing.PipeSystemType.DomesticColdWater;
                case Component.BIMConnector.BIMPipeSystemType.DomesticHotWater:
                    return Autodesk.Revit.DB.Plumbing.PipeSystemType.DomesticHotWater;
                case Component.BIMConnector.BIMPipeSystemType.FireProtectDry:
                    return Autodesk.Revit.DB.Plumbing.PipeSystemType.FireProtectDry;
                case Component.BIMConnector.BIMPipeSystemType.FireProtectOther:
                    return Autodesk.Revit.DB.Plumbing.PipeSystemType.FireProtectOther;
                case Component.BIMConnector.BIMPipeSystemType.FireProtectPreaction:
                    return Autodesk.Revit.DB.Plumbing.PipeSystemType.FireProtectPreaction;
                case Component.BIMConnector.BIMPipeSystemType.FireProtectWet:
                    return Autodesk.Revit.DB.Plumbing.PipeSystemType.FireProtectWet;
                case Component.BIMConnector.BIMPipeSystemType.HydronicReturn:
                    return Autodesk.Revit.DB.Plumbing.PipeSystemType.ReturnHydronic;
                case Component.BIMConnector.BIMPipeSystemType.HydronicSupply:
                    return Autodesk.Revit.DB.Plumbing.PipeSystemType.SupplyHydronic;
                case Component.BIMConnector.BIMPipeSystemType.OtherPipe:
                    return Autodesk.Revit.DB.Plumbing.PipeSystemType.OtherPipe;
                case Component.BIMConnector.BIMPipeSystemType.Sanitary:
                    return Autodesk.Revit.DB.Plumbing.PipeSystemType.Sanitary;
                case Component.BIMConnector.BIMPipeSystemType.Undefined:
                    return Autodesk.Revit.DB.Plumbing.PipeSystemType.UndefinedSystemType;
                default:
                    return Autodesk.Revit.DB.Plumbing.PipeSystemType.UndefinedSystemType;
            }
        }

        /// <summary>
        /// Get pipe flow configuration type
        /// </summary>
        /// <param name="bimPipeFlowConfig"></param>
        /// <returns></returns>
        public static Autodesk.Revit.DB.Plumbing.PipeFlowConfigurationType GetRevitPipeFlowConfiguration(
                    Component.BIMConnector.BIMPipeFlowConfiguration bimPipeFlowConfig)
        {
            // Unlike the duct mapping, both Uninitialized and unlisted values give Preset, and the
            // extra Fixture member maps to Fixture.
            switch (bimPipeFlowConfig)
            {
                case Component.BIMConnector.BIMPipeFlowConfiguration.Uninitialized:
                    return Autodesk.Revit.DB.Plumbing.PipeFlowConfigurationType.Preset;
                case Component.BIMConnector.BIMPipeFlowConfiguration.Calculated:
                    return Autodesk.Revit.DB.Plumbing.PipeFlowConfigurationType.Calculated;
                case Component.BIMConnector.BIMPipeFlowConfiguration.Specified:
                    return Autodesk.Revit.DB.Plumbing.PipeFlowConfigurationType.Specified;
                case Component.BIMConnector.BIMPipeFlowConfiguration.Fixture:
                    return Autodesk.Revit.DB.Plumbing.PipeFlowConfigurationType.Fixture;
                default:
                    return Autodesk.Revit.DB.Plumbing.PipeFlowConfigurationType.Preset;
            }
        }

        /// <summary>
        /// Get pipe loss method type
        /// </summary>
        /// <param name="bimPipeLossMethod"></param>
        /// <returns></returns>
        public static Autodesk.Revit.DB.Plumbing.PipeLossMethodType GetRevitPipeLossMethod(
                    Component.BIMConnector.BIMPipeLossMethodType bimPipeLossMethod)
        {
            // Same mapping as the duct loss method; CreatePipeConnector does not call it and
            // writes GetRevitPipeLossMethodOption's integer instead.
            switch (bimPipeLossMethod)
            {
                case Component.BIMConnector.BIMPipeLossMethodType.Undefined:
                    return Autodesk.Revit.DB.Plumbing.PipeLossMethodType.NoLoss;
                case Component.BIMConnector.BIMPipeLossMethodType.Coefficient:
                    return Autodesk.Revit.DB.Plumbing.PipeLossMethodType.LossCoefficient;
                case Component.BIMConnector.BIMPipeLossMethodType.PressureDrop:
                    return Autodesk.Revit.DB.Plumbing.PipeLossMethodType.PressureDrop;
                default:
                    return Autodesk.Revit.DB.Plumbing.PipeLossMethodType.NoLoss;
            }
        }

        /// <summary>
        /// Get pipe loss for each parameter option
        /// </summary>
        /// <param name="bimPipeLossMethod"></param>
        /// <returns></returns>
        public static int GetRevitPipeLossMethodOption(
                    Component.BIMConnector.BIMPipeLossMethodType bimPipeLossMethod)
        {
            // Returns the integer written straight into the pipe loss method parameter: Undefined
            // gives 0, Coefficient 2, PressureDrop 4, and any unlisted value 0, the same as
            // Undefined.
            switch (bimPipeLossMethod)
            {
                case Component.BIMConnector.BIMPipeLossMethodType.Undefined:
                    return 0;
                case Component.BIMConnector.BIMPipeLossMethodType.Coefficient:
                    return 2;
                case Component.BIMConnector.BIMPipeLossMethodType.PressureDrop:
                    return 4;
                default:
                    return 0;
            }
        }

        /// <summary>
        /// Sets the ConnectorElement's orientation to widthDirection
        /// </summary>
        /// <param name="revitObjectFactory">the revit object factory</param>
        /// <param name="connectorElement">connector from which to get orientation</param>
        /// <param name="widthDirection">width direction</param>
        public void SetConnectorOrientation(IRevitObjectFactory revitObjectFactory,
                                            Autodesk.Revit.DB.ConnectorElement connectorElement,
                                            Vector widthDirection)
        {
            // The connector's local frame; its BasisX is the axis compared with the requested
            // width direction.
            var m = connectorElement.CoordinateSystem;

            // Current width axis of the connector as placed.
            var x1 = m.BasisX;
            // Converts the BIM Vector into a Revit XYZ so the two axes can be crossed.
            var x2 = revitObjectFactory.NewXYZ(widthDirection.X, widthDirection.Y, widthDirection.Z);

            // A zero-length cross product means the axes are parallel or opposite (for example X
            // (1,0,0) and width (-2,0,0)), or the width vector is zero; in each such case no
            // rotation is made.
            if (x1.CrossProduct(x2).IsZeroLength())
            {
                // Leaves the element as placed, so calling this twice with the same parallel axis
                // changes nothing.
                return;
            }

            // Builds the rotation axis as a bound line from the frame origin one unit along
            // BasisZ, so the connector turns in its own face plane about its own centre.
            var l = revitObjectFactory
                    .NewLineBound(m.Origin, m.Origin.Add(m.BasisZ));

            // The turn is always a fixed quarter turn; the actual angle between BasisX and the
            // width direction is not measured. For example BasisX (1,0,0) and width (1,1,0) still
            // rotate by π/2.
            revitObjectFactory.RotateElement(connectorElement, l, Math.PI/2);
        }

        #endregion

        #region Constructor
        /// <summary>
        /// Constructor of ConnectorCreator
        /// </summary>
        /// <param name="revitObjectFactory"></param>
        /// <param name="revitElementManager"></param>/// 
        /// <param name="revitMatchingManager"></param>/// 
        /// <param name="connectorLocationCreator"></param>/// 
        /// <param name="revitParameterUtil"></param>
        public ConnectorCreator(IRevitObjectFactory revitObjectFactory,
                                IRevitElementManager revitElementManager,
                                IRevitMatchingManager revitMatchingManager,
                                IConnectorLocationCreator connectorLocationCreator,
                                IRevitParameterUtil revitParameterUtil,
                                ICreatorLogWriter logWriter)
        {
            // The constructor stores every dependency as given, without checking for null; the
            // parameter order differs from the assignment order, so callers must pass them in the
            // declared signature order.
            this._revitObjectFactory = revitObjectFactory;
            this._revitElementManager = revitElementManager;
            this._connectorLocationCreator = connectorLocationCreator;
            this._revitMatchingManager = revitMatchingManager;
            this._revitParameterUtil = revitParameterUtil;
            this._logWriter = logWriter;
        }
        #endregion

        #region Create Revit Connector
        /// <summary>
        /// Create the revit connector by BIMConnector
        /// </summary>
        /// <param name="bimConnector"></param>
        /// <returns></returns>
        public Autodesk.Revit.DB.ConnectorElement Create(BIMConnector bimConnector)
        {
            // Rejected before any Revit work, so a null argument leaves no placed element behind.
            if (bimConnector == null)
            {
                throw new System.ArgumentException("wrong connector data");
            }

            // Placement happens first and outside the try below, so any exception from the
            // location creator reaches the caller without being logged here.
            Autodesk.Revit.DB.ConnectorElement revitConnector
                                             = _connectorLocationCreator.Create(bimConnector);
            // Only ConnectorCreatorException is caught here; other exception types from the
            // helpers pass through without a log entry.
            try
            {
                // DefinitionType decides the helper, and each helper casts Definition to its own
                // definition class, so the two must agree for the chosen branch.
                switch (bimConnector.DefinitionType)
                {
                    // Cable tray: only rectangular shapes get size parameters and orientation; no
                    // transaction is opened.
                    case BIMConnector.BIMConnectorDefinitionType.CableTray:
                        return CreateCableTrayConnector(bimConnector, revitConnector);
                    // Conduit: only round shapes get a diameter binding; no transaction is opened.
                    case BIMConnector.BIMConnectorDefinitionType.Conduit:
                        return CreateConduitConnector(bimConnector, revitConnector);
                    // Electrical: no size parameters; domain values are written in a transaction.
                    case BIMConnector.BIMConnectorDefinitionType.Electrical:
                        return CreateElectricalConnector(bimConnector, revitConnector);
                    // Duct: size binding by shape plus flow and loss values in a transaction.
                    case BIMConnector.BIMConnectorDefinitionType.Duct:
                        return CreateDuctConnector(bimConnector, revitConnector);
                    // Pipe: diameter binding for round shapes plus flow, loss and slope values in
                    // a transaction.
                    case BIMConnector.BIMConnectorDefinitionType.Pipe:
                        return CreatePipeConnector(bimConnector, revitConnector);
                    default:
                        // Thrown inside the try so the catch below logs it like any helper
                        // failure; by this point the location creator has already produced an
                        // element.
                        throw new ConnectorCreatorException("Unknown connector type", ErrorDefinitions.ErrorCode.CreateRevitConnectorFailed);
                }
            }
            catch (ConnectorCreatorException ex)
            {
                // Logs against the BIM connector id, so the report points back to the source
                // connector instead of a Revit element id.
                this._logWriter.ReportError(bimConnector.Id, ex.ErrorCode, ex.Message);
                // Rethrows the same exception object, so callers still get the original error code
                // and any inner Revit exception.
                throw;
            }
        }

        /// <summary>
        /// Create the revit cableTray connector by BIMConnector
        /// </summary>
        /// <param name="bimConnector"></param>
        /// <param name="revitCableTrayConnector"></param>
        /// <returns></returns>
        private Autodesk.Revit.DB.ConnectorElement CreateCableTrayConnector(
                    BIMConnector bimConnector,
                    Autodesk.Revit.DB.ConnectorElement revitCableTrayConnector)
        {
            // TransactionFailException and Revit ApplicationException are the two failures turned
            // into ConnectorCreatorException here; other exceptions leave unchanged.
            try
            {
                // The definition is expected to be a BIMCableTrayConnectorDefinition, which Create
                // guarantees by routing only CableTray connectors here.
                BIMConnector.BIMCableTrayConnectorDefinition cableTrayConnectorDefinition = bimConnector.Definition as BIMConnector.BIMCableTrayConnectorDefinition;
                // Round or oval cable tray connectors skip the size bindings and the orientation
                // step but are still registered below.
                if (BIMConnector.BIMConnectorShape.Rectangular == cableTrayConnectorDefinition.ConnectorShape)
                {
                    // associate Revit connector height parameter to its corresponding revit family parameter 
                    Autodesk.Revit.DB.FamilyParameter revitFamilyParamHeight = _revitElementManager.FindFamilyParameter(cableTrayConnectorDefinition.HeightParameterId);
                    // Binds CONNECTOR_HEIGHT to the family parameter found for HeightParameterId,
                    // so the tray height follows that family parameter.
                    _revitParameterUtil.AssociateElementParameterToFamilyParameter(
                                            revitCableTrayConnector,
                                            Autodesk.Revit.DB.BuiltInParameter.CONNECTOR_HEIGHT,
                                            revitFamilyParamHeight);

                    // associate Revit connector width  parameter to its corresponding revit family parameter 
                    Autodesk.Revit.DB.FamilyParameter revitFamilyParamWidth = _revitElementManager.FindFamilyParameter(cableTrayConnectorDefinition.WidthParameterId);
                    // Width is bound in the same way from WidthParameterId before the connector is
                    // rotated.
                    _revitParameterUtil.AssociateElementParameterToFamilyParameter(
                                            revitCableTrayConnector,
                                            Autodesk.Revit.DB.BuiltInParameter.CONNECTOR_WIDTH,
                                            revitFamilyParamWidth);
                    // Orientation comes after both bindings; SetConnectorOrientation gives a
                    // quarter turn only when BasisX and WidthDirection are not parallel.
                    SetConnectorOrientation(_revitObjectFactory, revitCableTrayConnector, cableTrayConnectorDefinition.WidthDirection);
                }

                // Registration happens only after the size work succeeds, so a connector whose
                // binding throws is never recorded under its BIM id.
                _revitElementManager.RegisterConnectorElement(
                    bimConnector.Id,
                    revitCableTrayConnector);
                // Returns the same element that the location creator produced; no new element is
                // created here.
                return revitCableTrayConnector;
            }
            catch (TransactionFailException ex)
            {
                // Wraps the transaction failure with CreateRevitConnectorFailed and keeps the
                // original as the inner exception for Create's log entry.
                throw new ConnectorCreatorException(
                    "Failed to create CableTrayConnector by Revit API.", 
                    ex, 
                    ErrorDefinitions.ErrorCode.CreateRevitConnectorFailed);
            }
            catch (ApplicationException ex)
            {
                // A Revit API failure during lookup, binding or rotation is reported with the same
                // code and message as a transaction failure.
                throw new ConnectorCreatorException(
                    "Failed to create CableTrayConnector by Revit API.", 
                    ex, 
                    ErrorDefinitions.ErrorCode.CreateRevitConnectorFailed);
            }
        }


        /// <summary>
        /// Create the revit conduit connector by BIMConnector
        /// </summary>
        /// <param name="bimConnector"></param>
        /// <param name="revitConduitConnector"></param>
        /// <returns></returns>
        private Autodesk.Revit.DB.ConnectorElement CreateConduitConnector(
                BIMConnector bimConnector,
                Autodesk.Revit.DB.ConnectorElement revitConduitConnector)
        {
            // Same error handling as the cable tray path: the two Revit failure types become
            // ConnectorCreatorException with the inner cause kept.
            try
            {
                // Create sends only Conduit connectors here, so Definition is expected to be a
                // BIMConduitConnectorDefinition.
                BIMConnector.BIMConduitConnectorDefinition conduitConnectorDefinition = bimConnector.Definition as BIMConnector.BIMConduitConnectorDefinition;
                // Only round conduit connectors get a size binding; any other shape is registered
                // with its placed size untouched and no orientation step.
                if (BIMConnector.BIMConnectorShape.Round == conduitConnectorDefinition.ConnectorShape)
                {
                    // associate Revit connector diameter parameter to its corresponding revit family parameter 
                    Autodesk.Revit.DB.FamilyParameter revitFamilyParamDiameter = _revitElementManager.FindFamilyParameter(conduitConnectorDefinition.DiameterParameterId);
                    // Binds CONNECTOR_DIAMETER to the family parameter for DiameterParameterId.
                    _revitParameterUtil.AssociateElementParameterToFamilyParameter(
                                            revitConduitConnector,
                                            Autodesk.Revit.DB.BuiltInParameter.CONNECTOR_DIAMETER,
                                            revitFamilyParamDiameter);
                }

                // Registered after the optional binding so the element manager can find this
                // connector by BIM id from then on.
                _revitElementManager.RegisterConnectorElement(
                    bimConnector.Id,
                    revitConduitConnector);
                return revitConduitConnector;
            }
            catch (TransactionFailException ex)
            {
                // Transaction failures are rewrapped with the conduit-specific message.
                throw new ConnectorCreatorException(
                    "Failed to create ConduitConnector by Revit API.", 
                    ex, 
                    ErrorDefinitions.ErrorCode.CreateRevitConnectorFailed);
            }
            catch (ApplicationException ex)
            {
                // Revit API failures get the same conduit message and error code.
                throw new ConnectorCreatorException(
                    "Failed to create ConduitConnector by Revit API.", 
                    ex, 
                    ErrorDefinitions.ErrorCode.CreateRevitConnectorFailed);
            }
        }

        /// <summary>
        /// create revit duct connector using data in BIMConnector
        /// </summary>
        /// <param name="bimConnector"></param>
        /// <param name="revitDuctConnector"></param>
        /// <returns></returns>
        private Autodesk.Revit.DB.ConnectorElement CreateDuctConnector(
                    BIMConnector bimConnector,
                    Autodesk.Revit.DB.ConnectorElement revitDuctConnector)
        {
            // The outer try wraps both the size binding and the parameter transaction below, so
            // failures from either stage surface as one ConnectorCreatorException.
            try
            {
                // Create routes only Duct connectors here, so Definition is expected to be a
                // BIMDuctConnectorDefinition.
                BIMConnector.BIMDuctConnectorDefinition ductConnectorDefinition = bimConnector.Definition as BIMConnector.BIMDuctConnectorDefinition;
                // Shapes not listed in this switch fall through with no size binding and no
                // orientation, but still get registered and parameterised.
                switch (ductConnectorDefinition.ConnectorShape)
                {
                    // Round ducts have one size, so only the diameter is bound and the width
                    // direction is ignored.
                    case BIMConnector.BIMConnectorShape.Round:
                        // associate Revit connector diameter parameter to its corresponding revit family parameter 
                        Autodesk.Revit.DB.FamilyParameter revitFamilyParamDiameter = _revitElementManager.FindFamilyParameter(ductConnectorDefinition.DiameterParameterId);
                        // Ties CONNECTOR_DIAMETER to the family parameter found for
                        // DiameterParameterId.
                        _revitParameterUtil.AssociateElementParameterToFamilyParameter(
                                                revitDuctConnector,
                                                Autodesk.Revit.DB.BuiltInParameter.CONNECTOR_DIAMETER,
                                                revitFamilyParamDiameter);
                        // Skips the rectangular and oval work below.
                        break;
                    // Rectangular and oval share one path: both take height, width and
                    // orientation.
                    case BIMConnector.BIMConnectorShape.Rectangular:
                    // Oval connectors use the same height and width bindings as rectangular ones.
                    case BIMConnector.BIMConnectorShape.Oval:
                        // associate Revit connector height parameter to its corresponding revit family parameter
                        Autodesk.Revit.DB.FamilyParameter revitFamilyParamHeight = _revitElementManager.FindFamilyParameter(ductConnectorDefinition.HeightParameterId);
                        // Ties CONNECTOR_HEIGHT to the family parameter found for
                        // HeightParameterId.
                        _revitParameterUtil.AssociateElementParameterToFamilyParameter(
                                                revitDuctConnector,
                                                Autodesk.Revit.DB.BuiltInParameter.CONNECTOR_HEIGHT,
                                                revitFamilyParamHeight);

                        // associate Revit connector width  parameter to its corresponding revit family parameter 
                        Autodesk.Revit.DB.FamilyParameter revitFamilyParamWidth
                                        = _revitElementManager.FindFamilyParameter(ductConnectorDefinition.WidthParameterId);
                        // Ties CONNECTOR_WIDTH to the family parameter found for WidthParameterId.
                        _revitParameterUtil.AssociateElementParameterToFamilyParameter(
                                                revitDuctConnector,
                                                Autodesk.Revit.DB.BuiltInParameter.CONNECTOR_WIDTH,
                                                revitFamilyParamWidth);
                        // Turns the connector a quarter turn about its BasisZ unless its BasisX
                        // already lies along WidthDirection, as SetConnectorOrientation checks.
                        SetConnectorOrientation(_revitObjectFactory, revitDuctConnector, ductConnectorDefinition.WidthDirection);
                        break;
                }

                // Registration is made before the transaction starts, so it is not among the
                // changes a rollback of that transaction undoes.
                _revitElementManager.RegisterConnectorElement(
                    bimConnector.Id,
                    revitDuctConnector);

                // A single transaction holds all duct parameter writes so they are committed or
                // rolled back together.
                Autodesk.Revit.DB.Transaction transaction =
                    _revitObjectFactory.NewTransaction("Set connector properties");
                // Started before any Set call; the writes below assume this transaction is open.
                transaction.Start();

                // The inner catch only rolls back and rethrows; the outer catch then wraps the
                // error.
                try
                {
                    // Direction is written as the integer value of the mapped Revit enum, since
                    // the parameter is set with an int.
                    revitDuctConnector.
                       get_Parameter(Autodesk.Revit.DB.BuiltInParameter.RBS_DUCT_FLOW_DIRECTION_PARAM)
                       .Set((int)GetRevitFlowDirection(ductConnectorDefinition.FlowDirection));

                    // Written before the flow value so that the value chosen below matches the
                    // configuration now stored on the element.
                    revitDuctConnector.
                        get_Parameter(Autodesk.Revit.DB.BuiltInParameter.RBS_DUCT_FLOW_CONFIGURATION_PARAM)
                        .Set((int)GetRevitDuctFlowConfiguration(ductConnectorDefinition.FlowConfiguration));

                    // Calculated flow takes a text formula through SetValueString; Specified takes
                    // the numeric FlowFactor; Uninitialized, mapped to Preset, writes no flow
                    // value.
                    if (ductConnectorDefinition.FlowConfiguration == BIMConnector.BIMDuctFlowConfiguration.Calculated)
                    {
                        (revitDuctConnector.
                            get_Parameter(Autodesk.Revit.DB.BuiltInParameter.RBS_DUCT_FLOW_FORMULA_PARAM))
                            .SetValueString(ductConnectorDefinition.FlowValueExpression);
                    }
                    else if (ductConnectorDefinition.FlowConfiguration == BIMConnector.BIMDuctFlowConfiguration.Specified)
                    {
                        (revitDuctConnector.
                            get_Parameter(Autodesk.Revit.DB.BuiltInParameter.RBS_DUCT_FLOW_PARAM))
                            .Set(ductConnectorDefinition.FlowFactor);
                    }

                    (revitDuctConnector.
                        get_Parameter(Autodesk.Revit.DB.BuiltInParameter.RBS_DUCT_LOSS_METHOD_PARAM))
                        .Set((int)GetRevitDuctLossMethod(ductConnectorDefinition.LossMethod));

                    // Same pattern for losses: Coefficient writes a number and PressureDrop a text
                    // value; Undefined, stored as NoLoss, writes neither.
                    if (ductConnectorDefinition.LossMethod == BIMConnector.BIMDuctLossMethodType.Coefficient)
                    {
                        (revitDuctConnector.
                            get_Parameter(Autodesk.Revit.DB.BuiltInParameter.RBS_DUCT_LOSS_COEFFICIENT_PARAM))
                            .Set(ductConnectorDefinition.LossCoefficient);
                    }
                    else if (ductConnectorDefinition.LossMethod == BIMConnector.BIMDuctLossMethodType.PressureDrop)
                    {
                        (revitDuctConnector.
                            get_Parameter(Autodesk.Revit.DB.BuiltInParameter.RBS_DUCT_PRESSURE_DROP_PARAM))
                            .SetValueString(ductConnectorDefinition.PressureDropExpression);
                    }

                    ((revitDuctConnector.
                        get_Parameter(Autodesk.Revit.DB.BuiltInParameter.ALL_MODEL_DESCRIPTION)))
                        .Set(ductConnectorDefinition.Description);

                    // Committed through the factory rather than directly, with the transaction's
                    // own name passed back to it.
                    _revitObjectFactory.CommitTransaction(transaction, transaction.GetName());
                }
                catch (ApplicationException)
                {
                    // Undoes every parameter write made since Start, so a partly configured duct
                    // connector is not committed.
                    transaction.RollBack();
                    // Rethrown so the outer ApplicationException catch can wrap it as a
                    // ConnectorCreatorException.
                    throw;
                }
                // Returned only after a successful commit.
                return revitDuctConnector;
            }
            catch (TransactionFailException ex)
            {
                // A failure reported as TransactionFailException, for example from the commit,
                // becomes a duct-specific ConnectorCreatorException.
                throw new ConnectorCreatorException(
                    "Failed to create DuctConnector by Revit API.", 
                    ex, 
                    ErrorDefinitions.ErrorCode.CreateRevitConnectorFailed);
            }
            catch (ApplicationException ex)
            {
                // Also reached by errors rethrown after rollback, so both binding failures and
                // parameter-write failures end with this message.
                throw new ConnectorCreatorException(
                    "Failed to create DuctConnector by Revit API.", 
                    ex, 
                    ErrorDefinitions.ErrorCode.CreateRevitConnectorFailed);
            }

        }

        /// <summary>
        /// create revit ElectricalConnector using data in BIMConnector
        /// </summary>
        /// <param name="bimConnector"></param>
        /// <param name="revitElectricalConnector"></param>
        /// <returns></returns>
        private Autodesk.Revit.DB.ConnectorElement CreateElectricalConnector(
                    BIMConnector bimConnector,
                    Autodesk.Revit.DB.ConnectorElement revitElectricalConnector)
        {
            // Electrical connectors have no size binding; the outer try turns Revit failures into
            // ConnectorCreatorException as in the other helpers.
            try
            {
                // Create routes only Electrical connectors here, so Definition is expected to be a
                // BIMElectricalConnectorDefinition.
                BIMConnector.BIMElectricalConnectorDefinition electricConnectorDefinition =
                    bimConnector.Definition as BIMConnector.BIMElectricalConnectorDefinition;
                // Registered before the transaction opens, so a rollback of that transaction does
                // not take it back.
                _revitElementManager.RegisterConnectorElement(
                    bimConnector.Id, 
                    revitElectricalConnector);

                // One transaction holds the description and all power parameter writes.
                Autodesk.Revit.DB.Transaction transaction =
                    _revitObjectFactory.NewTransaction("Set connector properties");
                // Must be started before the Set calls below.
                transaction.Start();
                try
                {
                    (revitElectricalConnector.
                        get_Parameter(Autodesk.Revit.DB.BuiltInParameter.ALL_MODEL_DESCRIPTION))
                        .Set(electricConnectorDefinition.Description);

                    // True only for the PowerBalanced system type; it selects the single apparent
                    // load path further down.
                    bool isPowerOrBalancedPower =
                        electricConnectorDefinition.SystemType == BIMConnector.BIMElectricalSystemType.PowerBalanced;
                    // True only for PowerCircuit, which takes per-phase loads instead.
                    bool isPowerCircuit = 
                        electricConnectorDefinition.SystemType == BIMConnector.BIMElectricalSystemType.PowerCircuit;

                    // Every other system type (data, fire alarm and so on) gets only the
                    // description written above.
                    if (isPowerOrBalancedPower || isPowerCircuit)
                    {
                        // An empty or null classification name skips this step and leaves the
                        // connector's existing load classification in place.
                        if (!string.IsNullOrEmpty(electricConnectorDefinition.LoadClassification))
                        {
                            // Asks the factory for a load classification named by the BIM text,
                            // then stores its Id on the connector.
                            Autodesk.Revit.DB.Electrical.ElectricalLoadClassification loadClassification =
                                _revitObjectFactory.NewElectricalLoadClassification(
                                    electricConnectorDefinition.LoadClassification);
                            // The parameter holds an element id, so the classification's Id is
                            // written rather than its name.
                            revitElectricalConnector.
                                get_Parameter(Autodesk.Revit.DB.BuiltInParameter.RBS_LOAD_CLASSIFICATION_PARAM)
                                .Set(loadClassification.Id);
                        }

                        // The motor flag is stored as an integer: true becomes 1 and false 0.
                        revitElectricalConnector.
                            get_Parameter(Autodesk.Revit.DB.BuiltInParameter.RBS_ELEC_IS_MOTOR_PARAM)
                            .Set(electricConnectorDefinition.HasMotor ? 1 : 0);

                        // Written as a plain number, unlike the voltage and load values below,
                        // which go through text.
                        revitElectricalConnector.
                            get_Parameter(Autodesk.Revit.DB.BuiltInParameter.RBS_ELEC_POWER_FACTOR_PARAM)
                            .Set(electricConnectorDefinition.PowerFactor);

                        // Written as the integer of the mapped enum; any state other than Lagging
                        // becomes LeadingOrNotSpecified.
                        revitElectricalConnector.
                            get_Parameter(Autodesk.Revit.DB.BuiltInParameter.RBS_ELEC_POWER_FACTOR_STATE_PARAM)
                            .Set((int)GetRevitElectricalPowerFactorStateType(electricConnectorDefinition.PowerFactorState));

                        // The voltage text is passed to SetValueString, so Revit parses it as a
                        // value with units instead of a raw number.
                        revitElectricalConnector.
                            get_Parameter(Autodesk.Revit.DB.BuiltInParameter.RBS_ELEC_VOLTAGE_PARAM)
                            .SetValueString(electricConnectorDefinition.VoltageExpression);

                        // The pole count is written before the phase loads and also decides how
                        // many phases are filled in below.
                        revitElectricalConnector.
                            get_Parameter(Autodesk.Revit.DB.BuiltInParameter.RBS_ELEC_NUMBER_OF_POLES)
                            .Set(electricConnectorDefinition.NumberOfPoles);

                        // Balanced power uses one apparent load value for the whole connector.
                        if (isPowerOrBalancedPower) // Power / BalancedPower
                        {
                            // A single load text, parsed by SetValueString like the voltage.
                            revitElectricalConnector.
                                get_Parameter(Autodesk.Revit.DB.BuiltInParameter.RBS_ELEC_APPARENT_LOAD_PARAM)
                                .SetValueString(electricConnectorDefinition.ApparentLoadExpression);
                        }
                        else // PowerCircuit
                        {
                            // Phase A is always written for PowerCircuit, whatever the pole count.
                            revitElectricalConnector.
                                get_Parameter(Autodesk.Revit.DB.BuiltInParameter.RBS_ELEC_APPARENT_LOAD_PHASE_A_PARAM)
                                .SetValueString(electricConnectorDefinition.ApparentLoadPhase1Expression);
                            // Phase B needs at least two poles; with NumberOfPoles 2 phases A and
                            // B are written and C is left as it was.
                            if (electricConnectorDefinition.NumberOfPoles >= 2)
                            {
                                revitElectricalConnector.
                                    get_Parameter(Autodesk.Revit.DB.BuiltInParameter.RBS_ELEC_APPARENT_LOAD_PHASE_B_PARAM)
                                    .SetValueString(electricConnectorDefinition.ApparentLoadPhase2Expression);
                            }
                            // Phase C needs three or more poles; with NumberOfPoles 1 only phase A
                            // is written.
                            if (electricConnectorDefinition.NumberOfPoles >= 3)
                            {
                                revitElectricalConnector.
                                    get_Parameter(Autodesk.Revit.DB.BuiltInParameter.RBS_ELEC_APPARENT_LOAD_PHASE_C_PARAM)
                                    .SetValueString(electricConnectorDefinition.ApparentLoadPhase3Expression);
                            }
                        }
                    }

                    // Commits every write above as one unit through the factory.
                    _revitObjectFactory.CommitTransaction(transaction, transaction.GetName());
                }
                catch (ApplicationException)
                {
                    // Undoes the partial writes so the connector is not left half configured.
                    transaction.RollBack();
                    throw;
                }
                // Returned only after a successful commit.
                return revitElectricalConnector;
            }
            catch (TransactionFailException ex)
            {
                // Transaction failures get the electrical-specific message and the common error
                // code.
                throw new ConnectorCreatorException(
                    "Failed to create ElectricalConnector by Revit API.", 
                    ex, 
                    ErrorDefinitions.ErrorCode.CreateRevitConnectorFailed);
            }
            catch (ApplicationException ex)
            {
                // Catches both direct Revit failures and those rethrown after rollback.
                throw new ConnectorCreatorException(
                    "Failed to create ElectricalConnector by Revit API.", 
                    ex, 
                    ErrorDefinitions.ErrorCode.CreateRevitConnectorFailed);
            }
        }

        /// <summary>
        /// create revit PipeConnector using data in BIMConnector
        /// </summary>
        /// <param name="bimConnector"></param>
        /// <param name="revitPipeConnector"></param>
        /// <returns></returns>
        private Autodesk.Revit.DB.ConnectorElement CreatePipeConnector(
                    BIMConnector bimConnector,
                    Autodesk.Revit.DB.ConnectorElement revitPipeConnector)
        {
            // The outer try covers both the diameter binding and the parameter transaction, so
            // failures from either stage surface as one ConnectorCreatorException.
            try
            {
                // Create routes only Pipe connectors here, so Definition is expected to be a
                // BIMPipeConnectorDefinition.
                BIMConnector.BIMPipeConnectorDefinition pipeConnectorDefinition =
                    bimConnector.Definition as BIMConnector.BIMPipeConnectorDefinition;
                // Only round pipes get a size binding; no pipe shape is rotated.
                if (BIMConnector.BIMConnectorShape.Round == pipeConnectorDefinition.ConnectorShape)
                {
                    // associate Revit connector diameter parameter to its corresponding revit family parameter 
                    Autodesk.Revit.DB.FamilyParameter revitFamilyParamDiameter =
                        _revitElementManager.FindFamilyParameter(pipeConnectorDefinition.DiameterParameterId);
                    // Binds CONNECTOR_DIAMETER to the family parameter for DiameterParameterId.
                    _revitParameterUtil.AssociateElementParameterToFamilyParameter(
                                            revitPipeConnector,
                                            Autodesk.Revit.DB.BuiltInParameter.CONNECTOR_DIAMETER,
                                            revitFamilyParamDiameter);
                }

                // Registered before the transaction starts, so a rollback of that transaction
                // leaves it in place.
                _revitElementManager.RegisterConnectorElement(
                    bimConnector.Id,
                    revitPipeConnector);

                // One transaction holds all pipe parameter writes.
                Autodesk.Revit.DB.Transaction transaction =
                    _revitObjectFactory.NewTransaction("Set connector properties");
                // Started before any Set call below.
                transaction.Start();

                try
                {
                    // Shares the flow direction mapping with ducts; the enum value is written as
                    // an int.
                    revitPipeConnector.
                        get_Parameter(Autodesk.Revit.DB.BuiltInParameter.RBS_PIPE_FLOW_DIRECTION_PARAM)
                        .Set((int)GetRevitFlowDirection(pipeConnectorDefinition.FlowDirection));

                    // The flow configuration is written first, then the matching flow value below.
                    revitPipeConnector.
                        get_Parameter(Autodesk.Revit.DB.BuiltInParameter.RBS_PIPE_FLOW_CONFIGURATION_PARAM)
                        .Set((int)GetRevitPipeFlowConfiguration(pipeConnectorDefinition.FlowConfiguration));

                    // Uninitialized (stored as Preset) writes no flow value; the other three each
                    // write one parameter.
                    switch (pipeConnectorDefinition.FlowConfiguration)
                    {
                        // A calculated flow is a formula text, set through SetValueString.
                        case BIMConnector.BIMPipeFlowConfiguration.Calculated:
                            revitPipeConnector.
                                get_Parameter(Autodesk.Revit.DB.BuiltInParameter.RBS_PIPE_FLOW_FORMULA_PARAM)
                                .SetValueString(pipeConnectorDefinition.FlowValueExpression);
                            break;
                        // A specified flow writes FlowFactor as a number to the plain flow
                        // parameter.
                        case BIMConnector.BIMPipeFlowConfiguration.Specified:
                            revitPipeConnector.
                                get_Parameter(Autodesk.Revit.DB.BuiltInParameter.RBS_PIPE_FLOW_PARAM)
                                .Set(pipeConnectorDefinition.FlowFactor);
                            break;
                        // A fixture flow reuses FlowFactor but writes it to the fixture flow
                        // parameter instead.
                        case BIMConnector.BIMPipeFlowConfiguration.Fixture:
                            revitPipeConnector.
                                get_Parameter(Autodesk.Revit.DB.BuiltInParameter.RBS_PIPE_FIXTURE_FLOW_PARAM)
                                .Set(pipeConnectorDefinition.FlowFactor);
                            break;
                    }

                    // Written as the 0, 2 or 4 option from GetRevitPipeLossMethodOption, not as a
                    // cast of GetRevitPipeLossMethod's enum.
                    revitPipeConnector.
                        get_Parameter(Autodesk.Revit.DB.BuiltInParameter.RBS_PIPE_LOSS_METHOD_PARAM)
                        .Set(GetRevitPipeLossMethodOption(pipeConnectorDefinition.LossMethod));

                    // Undefined, written as option 0, sets no loss value; the two other methods
                    // each write one parameter.
                    switch (pipeConnectorDefinition.LossMethod)
                    {
                        // The coefficient is written as a number.
                        case BIMConnector.BIMPipeLossMethodType.Coefficient:
                            revitPipeConnector.
                                get_Parameter(Autodesk.Revit.DB.BuiltInParameter.RBS_PIPE_LOSS_COEFFICIENT_PARAM)
                                .Set(pipeConnectorDefinition.LossCoefficient);
                            break;
                        // The pressure drop is text, so Revit parses it with units through
                        // SetValueString.
                        case BIMConnector.BIMPipeLossMethodType.PressureDrop:
                            revitPipeConnector.
                                get_Parameter(Autodesk.Revit.DB.BuiltInParameter.RBS_PIPE_PRESSURE_DROP_PARAM)
                                .SetValueString(pipeConnectorDefinition.PressureDropExpression);
                            break;
                    }

                    // The slope flag is stored as an integer: true becomes 1 and false 0.
                    revitPipeConnector.
                        get_Parameter(Autodesk.Revit.DB.BuiltInParameter.RBS_PIPE_ALLOW_SLOPE_ADJUSTMENTS_PARAM)
                        .Set(pipeConnectorDefinition.AllowSlopeAdjustment ? 1 : 0);

                    // The description is written last, inside the same transaction as the flow and
                    // loss values.
                    revitPipeConnector.
                        get_Parameter(Autodesk.Revit.DB.BuiltInParameter.ALL_MODEL_DESCRIPTION)
                        .Set(pipeConnectorDefinition.Description);

                    // Commits all pipe writes as one unit.
                    _revitObjectFactory.CommitTransaction(transaction, transaction.GetName());
                }
                catch (ApplicationException)
                {
                    // Discards every write made since Start before passing the failure on.
                    transaction.RollBack();
                    throw;
                }
                // Returned only after a successful commit.
                return revitPipeConnector;
            }
            catch (TransactionFailException ex)
            {
                // Transaction failures become a pipe-specific ConnectorCreatorException, which
                // Create then logs.
                throw new ConnectorCreatorException(
                    "Failed to create PipeConnector by Revit API.", 
                    ex, 
                    ErrorDefinitions.ErrorCode.CreateRevitConnectorFailed);
            }
            catch (ApplicationException ex)
            {
                // Revit API failures, including those rethrown after rollback, get the same pipe
                // message and error code.
                throw new ConnectorCreatorException(
                    "Failed to create PipeConnector by Revit API.", 
                    ex, 
                    ErrorDefinitions.ErrorCode.CreateRevitConnectorFailed);
            }
        }
        #endregion

    }
}
