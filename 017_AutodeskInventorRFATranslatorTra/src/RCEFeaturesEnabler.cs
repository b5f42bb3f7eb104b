/*
 * Reports IFC support as off, so RevitServer never calls EnableIFC.
 */
namespace Autodesk.Inventor.RFATranslator.Translate.RevitServer
{
    class RCEFeaturesEnabler
    {
        public static bool IsIFCEnabled()
        {
            return false;
        }
    }
}
