/*
 * Binds one element id to a log writer, so each failure reported here becomes an error entry
 * tagged with that id.
 */
using Autodesk.Inventor.RFATranslator.Translate.Component;
using ErrorDefinitions = Autodesk.Inventor.RFATranslator.Translate.Component.ErrorDefinitions;

namespace Autodesk.Inventor.RFATranslator.Translate.RevitServer.Utils
{
    internal class RevitFailuresLogger : IRevitFailuresLogger
    {
        public RevitFailuresLogger(uint elementId, ICreatorLogWriter logWriter)
        {
            _elementId = elementId;
            _logWriter = logWriter;
        }

        public void LogFailure(ErrorDefinitions.ErrorCode errorCode, string failureDescription)
        {
            // The id given at construction is attached to every failure logged through this
            // instance.
            _logWriter.ReportError(_elementId, errorCode, failureDescription);
        }

        private uint _elementId;
        private ICreatorLogWriter _logWriter;
    }
}
