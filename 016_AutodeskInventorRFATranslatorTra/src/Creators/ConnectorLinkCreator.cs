using Autodesk.Inventor.RFATranslator.Translate.Component;
using Autodesk.Inventor.RFATranslator.Translate.RevitServer.Utils;
using Autodesk.Revit.DB;
using System;
using ErrorDefinitions = Autodesk.Inventor.RFATranslator.Translate.Component.ErrorDefinitions;

namespace Autodesk.Inventor.RFATranslator.Translate.RevitServer.Creators
{
    /// <summary>
    /// Connector link creator class.
    /// </summary>
    internal class ConnectorLinkCreator : IConnectorLinkCreator
    {
        /// <summary>
        /// Revit object factory object.
        /// </summary>
        private IRevitObjectFactory _revitObjectFactory;

        /// <summary>
        /// Revit element manager object.
        /// </summary>
        private IRevitElementManager _revitElementManager;

        /// <summary>
        /// Log writer for exception handling.
        /// </summary>
        private ICreatorLogWriter _logWriter;

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="revitObjectFactory">Revit object factory object.</param>
        /// <param name="revitElementManager">Revit element manager object.</param>
        /// <param name="logWriter">CreatorLogWriter object.</param>
        public ConnectorLinkCreator(IRevitObjectFactory revitObjectFactory,
                                    IRevitElementManager revitElementManager,
                                    ICreatorLogWriter logWriter)
        {
            _revitObjectFactory = revitObjectFactory;
            _revitElementManager = revitElementManager;
            _logWriter = logWriter;
        }

        /// <summary>
        /// Creates connector link in Revit from given <see cref="BIMConnectorLink"/>.
        /// </summary>
        /// <param name="bimConnectorLink"><see cref="BIMConnectorLink"/> object.</param>
        /// <exception cref="ConnectorLinkConnectorMissingCreatorException">Thrown when the connectors failed to get created.</exception>
        /// <exception cref="ConnectorLinkCreatorException">Thrown when connector link fails to get created.</exception>
        public void Create(BIMConnectorLink bimConnectorLink)
        {
            try
            {
                // Both connectors are looked up before any transaction is opened, so a missing
                // connector fails fast and leaves the document untouched.
                ConnectorElement revitConnector1 = _revitElementManager.FindConnectorElement(bimConnectorLink.connectorId1);
                ConnectorElement revitConnector2 = _revitElementManager.FindConnectorElement(bimConnectorLink.connectorId2);
                // A null from either lookup means that side's connector was never created; the
                // link cannot be made with only one end, so this is reported as a missing
                // connector rather than a transaction failure.
                if (revitConnector1 == null || revitConnector2 == null)
                {
                    throw new ConnectorLinkConnectorMissingCreatorException("One connector failed to create such that connector link loses.", ErrorDefinitions.ErrorCode.ConnectorLinkConnectorMissing);
                }
                
                // The inner try turns Revit and transaction failures into
                // ConnectorLinkCreatorException, so the outer handlers see only the two exception
                // types they log.
                try
                {
                    CreateConnectorLink(revitConnector1, revitConnector2);
                }
                catch (TransactionFailException ex)
                {
                    throw new ConnectorLinkCreatorException("Creating connector link failed.", ex, ErrorDefinitions.ErrorCode.ConnectorLinkCreatorTransactionFail);
                }
                catch (global::Autodesk.Revit.Exceptions.ApplicationException ex)
                {
                    throw new ConnectorLinkCreatorException("Creating connector link failed.", ex, ErrorDefinitions.ErrorCode.ConnectorLinkCreatorTransactionFail);
                }
            }
            catch (ConnectorLinkConnectorMissingCreatorException ex)
            {
                // The error is logged against the link's own Id, not either connector's, and then
                // rethrown so the caller still sees the failure.
                _logWriter.ReportError(bimConnectorLink.Id, ex.ErrorCode, ex.Message);
                throw;
            }
            catch (ConnectorLinkCreatorException ex)
            {
                _logWriter.ReportError(bimConnectorLink.Id, ex.ErrorCode, ex.Message);
                throw;
            }
        }

        /// <summary>
        /// Creates and sets connector link for given Revit ConnectorElements.
        /// </summary>
        /// <param name="revitConnector1">Revit ConnectorElement object 1.</param>
        /// <param name="revitConnector2">Revit ConnectorElement object 2.</param>
        private void CreateConnectorLink(ConnectorElement revitConnector1, ConnectorElement revitConnector2)
        {
            // The link is set inside its own named transaction, and the transaction name is passed
            // on to CommitTransaction.
            Transaction revitTransaction = _revitObjectFactory.NewTransaction("Create Connector Link");
            revitTransaction.Start();

            try
            {
                // Only connector 1 is given the link to connector 2; this method never calls the
                // reverse direction.
                revitConnector1.SetLinkedConnectorElement(revitConnector2);

                _revitObjectFactory.CommitTransaction(revitTransaction, revitTransaction.GetName());
            }
            catch (global::Autodesk.Revit.Exceptions.ApplicationException)
            {
                // Rolling back before rethrowing keeps a half-applied link from staying open in
                // the document; only Revit ApplicationException is caught here, so other
                // exceptions leave the transaction open.
                revitTransaction.RollBack();
                throw;
            }
        }
    }
}
