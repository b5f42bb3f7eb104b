/*
 * Converts a component Profile into a Revit CurveArrArray by turning each profile path into one
 * CurveArray through the path creator and appending them in order. Path or Revit API failures are
 * rethrown as ProfileCreatorException, and any partly built array is dropped.
 */
namespace Autodesk.Inventor.RFATranslator.Translate.RevitServer.Creators
{
    using Autodesk.Inventor.RFATranslator.Translate.Component;
    using Autodesk.Inventor.RFATranslator.Translate.RevitServer.Utils;
    using Autodesk.Revit.DB;
    using ProfilePath = System.Collections.Generic.List<Autodesk.Inventor.RFATranslator.Translate.Component.ProfileEntity>;

    internal class ProfileCreator : IProfileCreator
    {
        private IRevitObjectFactory _revitObjectFactory = null;
        private IProfilePathCreator _profilePathCreator = null;

        public ProfileCreator(IRevitObjectFactory revitObjectFactory, IProfilePathCreator profilePathCreator, ICreatorLogWriter logWriter)
        {
            _revitObjectFactory = revitObjectFactory;
            _profilePathCreator = profilePathCreator;
        }

        public CurveArrArray Create(Profile profile)
        {
            try
            {
                CurveArrArray profileArray = _revitObjectFactory.NewCurveArrArray();
                // Each path adds exactly one loop, so the result has as many CurveArrays as the
                // profile has paths, and none for an empty profile.
                foreach (ProfilePath path in profile.ProfilePaths)
                {
                    CurveArray curveArray = _profilePathCreator.Create(path);
                    profileArray.Append(curveArray);
                }
                return profileArray;
            }
            catch (ProfilePathCreatorException e)
            {
                throw new ProfileCreatorException("ProfileCreator.Create failed to create profile path", e);
            }
            catch (Autodesk.Revit.Exceptions.ApplicationException e)
            {
                throw new ProfileCreatorException("ProfileCreator.Create Revit API failed", e);
            }
        }
    }
}
