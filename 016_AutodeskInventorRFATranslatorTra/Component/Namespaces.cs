// Namespaces of the data model that the program names in a using and uses nothing of.
namespace Autodesk.Inventor.RFATranslator.Translate.Component.Log { internal static class NamespaceHolder { } }
namespace Autodesk.Inventor.RFATranslator.Translate.Component.Utils { internal static class NamespaceHolder { } }
