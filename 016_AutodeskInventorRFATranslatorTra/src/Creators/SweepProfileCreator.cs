/*
 * Converts a Profile into a Revit SweepProfile in two steps: IProfileCreator builds the
 * CurveArrArray, then the Revit object factory wraps it. Each of the caught exception kinds is
 * rethrown as SweepProfileCreatorException with the original as the inner exception, so callers
 * handle one type.
 */
using Autodesk.Inventor.RFATranslator.Translate.Component;
using Autodesk.Inventor.RFATranslator.Translate.RevitServer.Creators;
using Autodesk.Inventor.RFATranslator.Translate.RevitServer.Utils;
using Autodesk.Revit.DB;
using Autodesk.Revit.Exceptions;

namespace Autodesk.Inventor.RFATranslator.Translate.RevitServer.Creators
{
    internal class SweepProfileCreator : ISweepProfileCreator
    {
        private IRevitObjectFactory _revitObjectFactory;
        private IProfileCreator _profileCreator;
        public SweepProfileCreator(IRevitObjectFactory revitObjectFactory, IProfileCreator profileCreator)
        {
            _revitObjectFactory = revitObjectFactory;
            _profileCreator = profileCreator;
        }
        public SweepProfile Create(Profile profile)
        {
            try
            {
                CurveArrArray curveArrArray = _profileCreator.Create(profile);
                return _revitObjectFactory.NewSweepProfile(curveArrArray);
            }
            catch (ProfileCreatorException ex)
            {
                // A profile failure keeps its own ErrorCode, so the specific reason survives the
                // wrapping.
                throw new SweepProfileCreatorException("SweepProfileCreator.Create", ex, ex.ErrorCode);
            }
            // Revit API call, exception unavoidable at this time.
            catch (TransactionFailException ex)
            {
                // Revit failures from either step carry no error code of their own, so they are
                // reported as kFailedToCreateSweepProfile.
                throw new SweepProfileCreatorException("SweepProfileCreator.Create", ex, 
                    Component.ErrorDefinitions.ErrorCode.kFailedToCreateSweepProfile);
            }
            catch (ApplicationException ex)
            {
                // ApplicationException resolves to the Revit exceptions type because System is not
                // imported, so System.ApplicationException is not caught here.
                throw new SweepProfileCreatorException("SweepProfileCreator.Create", ex, 
                    Component.ErrorDefinitions.ErrorCode.kFailedToCreateSweepProfile);
            }
        }
    }
}
