/*
 * Builds a pattern by copying already created Revit elements once per pattern occurrence and
 * combining every copy into one element. The Revit ids of the patterned features are collected
 * first. Each occurrence's matrix is then converted to a Revit transform by the matrix creator,
 * the whole id set is copied with that transform, and each copy is fetched as a combinable
 * element. The call runs inside a failure log keyed to the pattern id, and Revit failures become
 * PatternCreatorException, which is reported and rethrown.
 */
using Autodesk.Inventor.RFATranslator.Translate.Component;
using Autodesk.Inventor.RFATranslator.Translate.RevitServer.Utils;
using Autodesk.Revit.DB;
using ApplicationException = Autodesk.Revit.Exceptions.ApplicationException;
using System;
using System.Collections.Generic;
using System.Linq;
using ErrorDefinition = Autodesk.Inventor.RFATranslator.Translate.Component.ErrorDefinitions;

namespace Autodesk.Inventor.RFATranslator.Translate.RevitServer.Creators
{
    class PatternCreator : IFeatureCreator
    {
        private IRevitObjectFactory _revitObjectFactory;
        private IRevitElementManager _revitElementManager;
        private IMatrixCreator _matrixCreator;
        private ElementManager _elementManager;
        private ICreatorLogWriter _logWriter;
        private RevitFailuresProcessor _creatorFailuresProcessor;

        public PatternCreator(ElementManager elementManager, IRevitElementManager revitElementManager, IRevitObjectFactory revitObjectFactory, ICreatorLogWriter logWriter, RevitFailuresProcessor creatorFailuresProcessor, IMatrixCreator matrixCreator)
        {
            _revitObjectFactory = revitObjectFactory;
            _revitElementManager = revitElementManager;
            _matrixCreator = matrixCreator;
            _elementManager = elementManager;
            _logWriter = logWriter;
            _creatorFailuresProcessor = creatorFailuresProcessor;
        }


        /// <summary>
        /// Wraps the factory copy so that Revit transaction and API failures surface as
        /// PatternCreatorException with the PatternCreatorFailed code.
        /// </summary>
        private ICollection<ElementId> CopyElements(ICollection<ElementId> elements, Transform transform)
        {
            try
            {
                return _revitObjectFactory.CopyElements(elements, transform);
            }
            catch (TransactionFailException revitTransactionFailException)
            {
                throw new PatternCreatorException("create pattern transaction failed", revitTransactionFailException, ErrorDefinition.ErrorCode.PatternCreatorFailed);
            }
            catch (ApplicationException revitApplicationException)
            {
                throw new PatternCreatorException("failed to create pattern via Revit API", revitApplicationException, ErrorDefinition.ErrorCode.PatternCreatorFailed);
            }
        }


        /// <summary>
        /// Creates a Revit pattern
        /// </summary>
        /// <param name="feature">a pattern feature</param>
        /// <returns>the combined Revit element of the patterned copies.</returns>
        public CombinableElement Create(Feature feature)
        {
            Pattern pattern = feature as Pattern;
            RevitFailuresLogger revitFailuresLogger = new RevitFailuresLogger(pattern.Id, _logWriter);
            _creatorFailuresProcessor.StartLog(revitFailuresLogger);
            try
            {
                try
                {
                    CombinableElementArray patternContainer = new CombinableElementArray();
                    List<ElementId> patternedElementIds = new List<ElementId>();

                    // Only features the Revit element manager already holds are collected; an id
                    // with no Revit counterpart is skipped without an error.
                    foreach (var patternedFeatureId in pattern.PatternedFeatures)
                    {
                        var patternedFeature = _revitElementManager.FindFeature(patternedFeatureId);
                        if (null != patternedFeature)
                        {
                            patternedElementIds.Add(patternedFeature.Id);
                        }
                    }
                    // Every occurrence copies the full set of collected elements, so two patterned
                    // features and three occurrences give six copies.
                    foreach (var occurrence in pattern.Occurrences)
                    {
                        var transform = _matrixCreator.Create(occurrence.Transform);

                        foreach (var elementId in _revitObjectFactory.CopyElements(patternedElementIds, transform))
                        {
                            // Each copied id is resolved to its element so that it can be added to
                            // the combine container.
                            var copiedElement = _revitObjectFactory.GetElement<CombinableElement>(elementId);
                            patternContainer.Append(copiedElement);
                        }
                    }

                    // The copies are returned as one combined element; the source features
                    // themselves are not put in the container.
                    return _revitObjectFactory.CombineElements(patternContainer);

                }
                catch (TransactionFailException revitTransactionFailException)
                {
                    throw new PatternCreatorException("Pattern Creator transaction failed", revitTransactionFailException, ErrorDefinition.ErrorCode.PatternCreatorFailed);
                }
                catch (ApplicationException revitApplicationException)
                {
                    throw new PatternCreatorException("Pattern Creator failed to create pattern", revitApplicationException, ErrorDefinition.ErrorCode.PatternCreatorFailed);
                }
            }
            catch (PatternCreatorException patternCreatorException)
            {
                // Only PatternCreatorException is reported; other exception types propagate
                // unreported but still reach the finally block.
                _logWriter.ReportError(pattern.Id, patternCreatorException.ErrorCode, patternCreatorException.Message);
                throw;
            }
            finally
            {
                // Runs on success and on failure, so the failure log is closed and the feature is
                // reported as finished either way.
                _creatorFailuresProcessor.EndLog();
                _logWriter.ReportObjectFinishedCreating(feature.Id);
            }
        }
    }
}
