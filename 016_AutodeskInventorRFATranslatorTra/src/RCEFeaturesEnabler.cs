/*
 * Reports IFC export as enabled; IsIFCEnabled always returns true.
 */
namespace Autodesk.Inventor.RFATranslator.Translate.RevitServer
{
    class RCEFeaturesEnabler
    {
        public static bool IsIFCEnabled()
        {
            return true;
        }
    }
}
