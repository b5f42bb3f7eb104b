using Autodesk.Revit.DB;

namespace Autodesk.Inventor.RFATranslator.Translate.RevitServer.Utils
{
    /// <summary>
    /// Interface to facilitate working with revit parameter.
    /// </summary>
    internal interface IRevitParameterUtil
    {
        //
        // Summary:
        //     Sets a relationship between element parameter and family parameter, so values
        //     of both parameters would be always equal.
        //
        // Parameters:
        //   param:
        //     Revit element parameter instance to sets bond.
        //
        //   familyParam:
        //     Revit family parameter instance to sets bond.
        void AssociateElementParameterToFamilyParameter(Parameter param, FamilyParameter familyParam);
        //
        // Summary:
        //     Sets relation of element parameter to new created family parameter, so values
        //     of both parameters would be always equal.
        //
        // Parameters:
        //   element:
        //     The Revit element with the builtIn parameter to be associated with new family
        //     parameter.
        //
        //   builtInParam:
        //     Revit parameter instance, which is a part of element to be associated with
        //     family parameter.
        //
        //   familyParam:
        //     Revit family parameter instance to create relation with element parameter.
        //
        // Returns:
        //     Result parameter.
        Parameter AssociateElementParameterToFamilyParameter(Element element, BuiltInParameter builtInParam,
            FamilyParameter familyParam);
        //
        // Summary:
        //     Sets value of parameter to specified ElementId.
        //
        // Parameters:
        //   param:
        //     Revit parameter instance, in which current ElementId value will be replaced
        //     by new value.
        //
        //   value:
        //     New value of the parameter.
        //
        // Returns:
        //     True, if parameter has been set, false otherwise.
        bool SetParameterValue(Parameter param, ElementId value);
    }
}
