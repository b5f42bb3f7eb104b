using System;

using Autodesk.Inventor.RFATranslator.Translate.Component;

namespace Autodesk.Inventor.RFATranslator.Translate.RevitServer.Utils
{
    /// <summary>
    /// Interface for getting Revit family template path.
    /// </summary>
    internal interface IRevitTemplateManager
    {
        //
        // Summary:
        //     Gets Revit family template file path.
        //
        // Parameters:
        //   templateType:
        //     Type of Revit family template.
        //
        // Returns:
        //     String, representing Revit family file template path.
        string GetRevitFamilyTemplate(RFAExportSettings.RevitFamilyTemplateType templateType);
        //
        // Summary:
        //     Gets Revit project file template.
        //
        // Returns:
        //     String, representing Revit project file template path.
        string GetRevitProjectTemplate();
    }
}
