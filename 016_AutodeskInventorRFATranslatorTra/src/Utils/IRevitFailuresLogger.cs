/*
 * Records a failure as an ErrorCode plus a text description; nothing is returned.
 */
using Autodesk.Inventor.RFATranslator.Translate.Component.ErrorDefinitions;

namespace Autodesk.Inventor.RFATranslator.Translate.RevitServer.Utils
{
    interface IRevitFailuresLogger
    {
        void LogFailure(ErrorCode errorCode, string failureDescription);
    }
}
