/*
 * Supplies UI glue that ignores parameter renames and throws NotImplementedException when rule
 * code asks for a form object, using a resource message formatted in the current culture.
 */
using System.Globalization;
using Autodesk.iLogic.Core;
using Autodesk.iLogic.Interfaces;
using Autodesk.iLogic.Plugin.Resources;
using Inventor;

namespace Autodesk.iLogic.Plugin
{
    internal class NullUiBuilder : UiBuilderGlue
    {
        public void RenameParameter(Document doc, string oldName, string newName)
        { }
        public IiLogicForm CreateFormObjectForRuleCode(Document doc, Application app)
        {
            throw new System.NotImplementedException(string.Format(CultureInfo.CurrentCulture, ExceptionMsgs.FunctionNotImplemented, "iLogicForm"));
        }
    }
}
