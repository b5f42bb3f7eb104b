/*
 * Receives reports keyed by a uint element id: errors carry an ErrorCode plus free text, and
 * completion of an object is reported through a separate call.
 */
using Autodesk.Inventor.RFATranslator.Translate.Component;
using Autodesk.Revit.DB;
using Autodesk.Inventor.RFATranslator.Translate.Component.ErrorDefinitions;

namespace Autodesk.Inventor.RFATranslator.Translate.RevitServer.Utils
{
    interface ICreatorLogWriter
    {
        void ReportError(uint elementId, ErrorCode errorCode, string additionalInformation);
        void ReportObjectFinishedCreating(uint elementId);
    }
}
