/*
 * Applies a part's appearance data to the Revit family in a fixed order: the family-wide asset
 * first, then the body, feature and face overrides. Each step is delegated to a creator fetched
 * from the factory. An AppearanceCreatorException from any one item is swallowed, so the remaining
 * items are still processed.
 */
using Autodesk.Inventor.RFATranslator.Translate.Component;
using Autodesk.Inventor.RFATranslator.Translate.RevitServer.Utils;

namespace Autodesk.Inventor.RFATranslator.Translate.RevitServer.Creators
{
    internal class AppearancesCreator : IAppearancesCreator
    {
        private IFamilyCreatorFactory _familyCreatorFactory;
        private ElementManager _elementManager;

        public AppearancesCreator(IFamilyCreatorFactory familyCreatorFactory, ElementManager elementManager)
        {
            _familyCreatorFactory = familyCreatorFactory;
            _elementManager = elementManager;
        }

        public void Create(AppearancesData appearancesData)
        {
            // Null data means there is nothing to apply, and no creator is requested.
            if (appearancesData == null)
            {
                return;
            }

            Asset asset = _elementManager.FindElement<Asset>(appearancesData.AppearanceId);
            // A missing family asset skips only the family-level appearance; the overrides below
            // are still applied.
            if (asset != null)
            {
                try
                {
                    _familyCreatorFactory.GetFamilyAppearanceCreator().Create(asset);
                }
                catch (AppearanceCreatorException) { }
            }

            // Overrides run after the family appearance, with faces last; a failed item is skipped
            // and the loop continues with the next one.
            foreach (var bodyAppearanceData in appearancesData.BodyAppearanceOverridesData)
            {
                try
                {
                    BodyAppearanceData tempBodyAppearanceData = bodyAppearanceData;
                    _familyCreatorFactory.GetBodyAppearanceCreator().Create(tempBodyAppearanceData);
                }
                catch (AppearanceCreatorException) { }
            }

            // The factory is asked for a creator on every item rather than once per loop.
            foreach (var featureAppearanceData in appearancesData.FeatureAppearanceOverridesData)
            {
                try
                {
                    FeatureAppearanceData tempFeatureAppearanceData = featureAppearanceData;
                    _familyCreatorFactory.GetFeatureAppearanceCreator().Create(tempFeatureAppearanceData);
                }
                catch (AppearanceCreatorException) { }
            }

            foreach (var faceAppearanceData in appearancesData.FaceAppearanceOverridesData)
            {
                try
                {
                    FaceAppearanceData tempFaceAppearanceData = faceAppearanceData;
                    _familyCreatorFactory.GetFaceAppearanceCreator().Create(tempFaceAppearanceData);
                }
                catch (AppearanceCreatorException) { }
            }
        }
    }
}
