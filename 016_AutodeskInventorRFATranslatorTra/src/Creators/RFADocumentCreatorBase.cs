/*
 * Provides steps shared by the family document creators: creating family parameters in two passes,
 * then connectors followed by connector links. A failure on one parameter, connector or link is
 * swallowed so the rest are still processed.
 */
using System.Collections.Generic;
using Autodesk.Revit.DB;
using Autodesk.Revit.DB.ExtensibleStorage;
using Autodesk.Inventor.RFATranslator.Translate.Component;
using Autodesk.Inventor.RFATranslator.Translate.RevitServer.Utils;
using Parameter = Autodesk.Inventor.RFATranslator.Translate.Component.Parameter;

namespace Autodesk.Inventor.RFATranslator.Translate.RevitServer.Creators
{
    internal abstract class RFADocumentCreatorBase
    {
        protected void CreateParameters(FamilyManager familyMgr, IFamilyParameterCreator familyParameterCreator, IEnumerable<Parameter> parameters, ICreatorLogWriter logWriter)
        {
            // first pass to create parameter definitions
            foreach (Parameter pm in parameters)
            {
                // Only parameters flagged NeedExportToRevit get a family parameter definition, and
                // a failed definition is skipped.
                if (pm.NeedExportToRevit)
                {
                    try
                    {
                        familyParameterCreator.Create(pm, familyMgr);
                    }
                    catch (FamilyParameterCreatorException)
                    {
                    }
                }
            } // second pass to set parameter formulas
            // Formulas are set only after every definition exists, so a formula can name a
            // parameter that comes later in the list. This pass covers all parameters, including
            // unexported ones.
            foreach (Parameter pm in parameters)
            {
                FamilyParameterCreator.SetParameterFormula(familyMgr, pm, logWriter);
            }
        }

        protected void CreateConnectors(IConnectorCreator connectorCreator, IEnumerable<BIMConnector> connectors, IConnectorLinkCreator connectorLinkCreator, IEnumerable<BIMConnectorLink> connectorLinks)
        {
            // A null connector or link list is skipped, not treated as an error.
            if (connectors != null)
            {
                foreach (BIMConnector connector in connectors)
                {
                    try
                    {
                        connectorCreator.Create(connector);
                    }
                    catch (ConnectorCreatorException)
                    {
                    }
                }
            }
            // Links are processed after all connectors have been attempted, and each failing link
            // is skipped on its own.
            if (connectorLinks != null)
            {
                foreach (BIMConnectorLink link in connectorLinks)
                {
                    try
                    {
                        connectorLinkCreator.Create(link);
                    }
                    catch (ConnectorLinkConnectorMissingCreatorException)
                    {
                    }
                    catch (ConnectorLinkCreatorException)
                    {
                    }
                }
            }
        }
    }
}
