/*
 * Accumulates Revit features into one solid body per component solid body id. Each new feature is
 * combined with the body found for that id, or becomes the body when none is found. The result is
 * then registered under the id. Revit failures during the combine become
 * SolidBodyCreatorException, which is logged against the solid body id and rethrown.
 */
#region Namespaces
using System;
using Autodesk.Inventor.RFATranslator.Translate.Component;
using Autodesk.Inventor.RFATranslator.Translate.RevitServer.Utils;
using Autodesk.Revit.DB;
using ApplicationException = Autodesk.Revit.Exceptions.ApplicationException;
#endregion

namespace Autodesk.Inventor.RFATranslator.Translate.RevitServer.Creators
{
    class SolidBodyCreator : ISolidBodyCreator
    {
        public SolidBodyCreator(IRevitObjectFactory revitObjectFactory, IRevitElementManager revitElementMgr, 
                                ICreatorLogWriter logWriter)
        {
            _revitObjectFactory = revitObjectFactory;
            _revitElementMgr = revitElementMgr;
            _logWriter = logWriter;
        }

        public CombinableElement Create(UInt32 solidBodyId, CombinableElement revitFeature)
        {
            try
            {
                CombinableElement revitSolidBody = _revitElementMgr.FindSolidBody(solidBodyId);
                try
                {
                    // Example: if the first feature for id 7 finds no body, it is registered as
                    // the body itself. A second feature for id 7 that finds that body is combined
                    // with it, and the combined element is registered under 7.
                    if (null != revitSolidBody)
                    {
                        CombinableElementArray combinableElementArr = _revitObjectFactory.NewCombineElementArray();
                        combinableElementArr.Append(revitSolidBody);
                        combinableElementArr.Append(revitFeature);

                        revitSolidBody = _revitObjectFactory.CombineElements(combinableElementArr);
                    }
                    else
                        revitSolidBody = revitFeature;
                }
                catch (TransactionFailException ex)
                {
                    throw new SolidBodyCreatorException("failed to combine feature due to Revit API error", ex, Component.ErrorDefinitions.ErrorCode.SolidBodyCreationFailure);
                }
                catch (ApplicationException ex)
                {
                    throw new SolidBodyCreatorException("failed to combine feature due to Revit API error", ex, Component.ErrorDefinitions.ErrorCode.SolidBodyCreationFailure);
                }

                // Registration happens only after a successful combine. If combining fails, this
                // method does not touch the earlier registration for the id.
                _revitElementMgr.RegisterSolidBody(solidBodyId, revitSolidBody);

                return revitSolidBody;
            }
            catch (SolidBodyCreatorException ex)
            {
                _logWriter.ReportError(solidBodyId, ex.ErrorCode, ex.Message );
                throw;
            }
        }

        #region Private members
        private IRevitObjectFactory _revitObjectFactory;
        private IRevitElementManager _revitElementMgr;
        private ICreatorLogWriter _logWriter;
        #endregion
    } // SolidBodyCreator
}
