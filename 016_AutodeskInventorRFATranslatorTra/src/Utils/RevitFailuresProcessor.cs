/*
 * Handles Revit transaction failures: it logs each failure message to the most recently started
 * logger, then decides whether the transaction commits, rolls back or continues. Callers pair
 * StartLog and EndLog around work, so loggers nest as a stack. With no logger pushed, failures are
 * still processed but nothing is logged.
 */
using System.Collections.Generic;
using Autodesk.Inventor.RFATranslator.Translate.Component;
using Autodesk.Revit.DB;
using ErrorDefinitions = Autodesk.Inventor.RFATranslator.Translate.Component.ErrorDefinitions;

namespace Autodesk.Inventor.RFATranslator.Translate.RevitServer.Utils
{
    internal class RevitFailuresProcessor : IFailuresProcessor
    {
        public void StartLog(IRevitFailuresLogger logger)
        {
            _loggers.Push(logger);
        }

        public void EndLog()
        {
            // Stack.Pop throws if EndLog is called more times than StartLog.
            _loggers.Pop();
        }

        public void Dismiss(Document doc)
        {

        }

        public FailureProcessingResult ProcessFailures(FailuresAccessor failuresAccessor)
        {
            IList<FailureMessageAccessor> failures = failuresAccessor.GetFailureMessages();
            bool bLimitReached = false;
            bool hasFailingElements = false;
            IRevitFailuresLogger logger = null;
            if (_loggers.Count > 0)
            {
                logger = _loggers.Peek();
            }
            foreach (FailureMessageAccessor failure in failures)
            {
                if (failuresAccessor.GetAttemptedResolutionTypes(failure).Count >= 3)  // if 3+ resolutions were attempted for the failure
                {
                    bLimitReached = true;
                }
                if (failure.GetFailingElementIds().Count > 0)  // if there is failingelementId associated with the failure
                {
                    hasFailingElements = true;
                }
                // Any severity other than a warning, including errors, is logged with the Revit
                // error code.
                ErrorDefinitions.ErrorCode error = failure.GetSeverity() == FailureSeverity.Warning ? ErrorDefinitions.ErrorCode.E_REVIT_WARNING : ErrorDefinitions.ErrorCode.E_REVIT_ERROR;
                if (logger != null)
                    logger.LogFailure(error, failure.GetDescriptionText());
            }
            // A failure with repeated resolution attempts forces a rollback before the later
            // checks run, even when every failure is only a warning.
            if (bLimitReached) // default value of LIMIT is 3
                return FailureProcessingResult.ProceedWithRollBack;
            if (failuresAccessor.GetSeverity() == FailureSeverity.Warning)
            {
                // The overall severity is a warning, so only warnings are present; they are
                // deleted and the transaction commits.
                failuresAccessor.DeleteAllWarnings();
                return FailureProcessingResult.ProceedWithCommit;
            }
            else if (hasFailingElements) // roll back when there is failingelementId 
            {
                return FailureProcessingResult.ProceedWithRollBack;
            }
            // Errors with no failing element ids reach this point and are left for further failure
            // processing.
            return FailureProcessingResult.Continue;
        }

        private Stack<IRevitFailuresLogger> _loggers = new Stack<IRevitFailuresLogger>();
    }
}
