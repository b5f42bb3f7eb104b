/*
 * Writes a BIM component description into a Revit family: first the family category, then one
 * family parameter per model property. The category comes from the description's Revit category
 * name, looked up in a fixed table with Generic Models as the fallback, and is set only when an
 * OmniClass code is present. Each property is matched to a built-in parameter or an existing named
 * parameter, or else gets a new parameter typed by its value's runtime type. Each value is set in
 * its own transaction. Errors are logged per property, so one failing property does not stop the
 * rest.
 */
using System;
using System.Collections.Generic;
using Autodesk.Inventor.RFATranslator.Translate.RevitServer.Utils;
using Autodesk.Inventor.RFATranslator.Translate.Component;
using RevitAPI = Autodesk.Revit.DB;
using ErrorDefinitions = Autodesk.Inventor.RFATranslator.Translate.Component.ErrorDefinitions;

namespace Autodesk.Inventor.RFATranslator.Translate.RevitServer.Creators
{
    using Component = Autodesk.Inventor.RFATranslator.Translate.Component;
    internal class ComponentDescriptionCreator : IComponentDescriptionCreator
    {
        private IRevitObjectFactory _revitObjectFactory;
        private ICreatorLogWriter _logWriter;
        /// <summary>
        /// Maps model property keys to Revit built-in parameters. It is filled once in the
        /// constructor, so a property that matches is written to the family's standard parameter
        /// instead of a new custom one.
        /// </summary>
        private Dictionary<string, RevitAPI.BuiltInParameter> _propertyNameToBuiltInParameterMap;

        /// <summary>
        /// Maps category display names to built-in categories using the default case-sensitive
        /// string comparer. "doors" would therefore miss "Doors" and fall back to Generic Models,
        /// like any name not listed here.
        /// </summary>
        private Dictionary<string, RevitAPI.BuiltInCategory> _categoryNameToBuiltInCategory =
            new Dictionary<string, RevitAPI.BuiltInCategory>()
            {
                {"Air Terminals", RevitAPI.BuiltInCategory.OST_DuctTerminal},
                {"Casework", RevitAPI.BuiltInCategory.OST_Casework},
                {"Communication Devices", RevitAPI.BuiltInCategory.OST_CommunicationDevices},
                {"Data Devices", RevitAPI.BuiltInCategory.OST_DataDevices},
                {"Doors", RevitAPI.BuiltInCategory.OST_Doors},
                {"Duct Accessories", RevitAPI.BuiltInCategory.OST_DuctAccessory},
                {"Electrical Equipment", RevitAPI.BuiltInCategory.OST_ElectricalEquipment},
                {"Electrical Fixtures", RevitAPI.BuiltInCategory.OST_ElectricalFixtures},
                {"Fire Alarm Devices", RevitAPI.BuiltInCategory.OST_FireAlarmDevices},
                {"Furniture", RevitAPI.BuiltInCategory.OST_Furniture},
                {"Furniture Systems", RevitAPI.BuiltInCategory.OST_FurnitureSystems},
                {"Generic Models", RevitAPI.BuiltInCategory.OST_GenericModel},
                {"Lighting Devices", RevitAPI.BuiltInCategory.OST_LightingDevices},
                {"Lighting Fixtures", RevitAPI.BuiltInCategory.OST_LightingFixtures},
                {"Mechanical Equipment", RevitAPI.BuiltInCategory.OST_MechanicalEquipment},
                {"Nurse Call Devices", RevitAPI.BuiltInCategory.OST_NurseCallDevices},
                {"Pipe Accessories", RevitAPI.BuiltInCategory.OST_PipeAccessory},
                {"Pipe Fittings", RevitAPI.BuiltInCategory.OST_PipeFitting},
                {"Planting", RevitAPI.BuiltInCategory.OST_Planting},
                {"Plumbing Fixtures", RevitAPI.BuiltInCategory.OST_PlumbingFixtures},
                {"Railings", RevitAPI.BuiltInCategory.OST_StairsRailing},
                {"Specialty Equipment", RevitAPI.BuiltInCategory.OST_SpecialityEquipment},
                {"Security Devices", RevitAPI.BuiltInCategory.OST_SecurityDevices},
                {"Site", RevitAPI.BuiltInCategory.OST_Site},
                {"Structural Columns", RevitAPI.BuiltInCategory.OST_StructuralColumns},
                {"Structural Connections", RevitAPI.BuiltInCategory.OST_StructConnectionSymbols},
                {"Structural Foundations", RevitAPI.BuiltInCategory.OST_StructuralFoundation},
                {"Structural Framing", RevitAPI.BuiltInCategory.OST_StructuralFraming},
                {"Structural Stiffeners", RevitAPI.BuiltInCategory.OST_StructuralStiffener},
                {"Telephone Devices", RevitAPI.BuiltInCategory.OST_TelephoneDevices},
                {"Windows", RevitAPI.BuiltInCategory.OST_Windows}
            }; 
        
        public ComponentDescriptionCreator(
            IRevitObjectFactory revitObjectFactory, 
            ICreatorLogWriter logWriter)
        {
            _revitObjectFactory = revitObjectFactory;
            _logWriter = logWriter;
            _propertyNameToBuiltInParameterMap = RevitAPISupport.GetPropertyNameToBuiltInParameterMap();
        }

        /// <summary>
        /// Setting the category and writing the properties are independent. A failed category is
        /// logged under the description id and the property loop still runs. Each property has its
        /// own try block and is logged with the parameter error code.
        /// </summary>
        public void Create(BIMComponentDescription bimComponentDescription, RevitAPI.FamilyManager familyMgr)
        {
            // Without an OmniClass code the family category is left as it is, even when
            // RevitCategory is filled in.
            if (!String.IsNullOrEmpty(bimComponentDescription.OmniClass))
            {
                try
                {
                    // This starting value covers a blank RevitCategory: the && short-circuits,
                    // TryGetValue is never called, and Generic Models stays.
                    RevitAPI.BuiltInCategory builtInCategory = RevitAPI.BuiltInCategory.OST_GenericModel;
                    if (!string.IsNullOrWhiteSpace(bimComponentDescription.RevitCategory) && 
                        !_categoryNameToBuiltInCategory.TryGetValue(bimComponentDescription.RevitCategory, out builtInCategory))
                    {
                        // On a miss, TryGetValue sets the out value to the enum default, so it
                        // must be reset here. For example, "Railings" gives OST_StairsRailing,
                        // while a name not in the table gives OST_GenericModel.
                        builtInCategory = RevitAPI.BuiltInCategory.OST_GenericModel;
                    }
                    // The category and the OmniClass code are applied together in one factory
                    // call.
                    _revitObjectFactory.SetFamilyCategory(builtInCategory, bimComponentDescription.OmniClass);
                }
                catch (TransactionFailException)
                {
                    _logWriter.ReportError(bimComponentDescription.Id, ErrorDefinitions.ErrorCode.CreateBIMComponentDescriptionTransactionError, "Set category failed!");
                }
                catch (Autodesk.Revit.Exceptions.ApplicationException)
                {
                    _logWriter.ReportError(bimComponentDescription.Id, ErrorDefinitions.ErrorCode.CreateBIMComponentDescriptionTransactionError, "Set category failed!");
                }
            }

            foreach(KeyValuePair<string, BIMComponentDescription.ModelProperty> pair in bimComponentDescription.GetModelProperties())
            {
                try
                {
                    // The group only matters when a new parameter is created. Existing parameters
                    // keep their own group.
                    RevitAPI.BuiltInParameterGroup revitCategory = BIMCategoryToRevitCategory(pair.Value.GroupName);
                    string uniqueName = pair.Value.Name;
                    // try get existing parameter first.
                    RevitAPI.BuiltInParameter builtInParameter;
                    // The built-in lookup uses the dictionary key, while the name lookup and any
                    // new parameter use pair.Value.Name. The two strings may differ.
                    bool isBuiltInParameter = _propertyNameToBuiltInParameterMap.TryGetValue(pair.Key, out builtInParameter);
                    RevitAPI.FamilyParameter familyParameter = null;

                    if(isBuiltInParameter)
                    {
                        // The family may not expose this built-in parameter. The result is then
                        // null and the name lookup below is tried.
                        familyParameter = familyMgr.get_Parameter(builtInParameter);
                    }

                    // A parameter found by name skips the property entirely and keeps its current
                    // value. Only a built-in match gets its value overwritten.
                    if (null == familyParameter)
                    {
                        familyParameter = familyMgr.get_Parameter(uniqueName);
                        if (familyParameter != null)
                            continue;
                    }

                    // otherwise, create new one.
                    RevitAPI.Transaction trans = _revitObjectFactory.NewTransaction(
                        "Create model properties parameter");
                    // One transaction per property means a failure undoes only this property's new
                    // parameter and value.
                    trans.Start();
                    try 
                    {
                        object value = pair.Value.Value;
                        // Each branch creates a parameter only when none was found. A built-in
                        // parameter keeps its own type and just receives the value.
                        if (value is bool) 
                        {
                            if(null == familyParameter)
                            {
                                familyParameter = _revitObjectFactory.NewFamilyParameter(uniqueName, 
                                    revitCategory, RevitAPI.ParameterType.YesNo, false);
                            }
                            // Booleans are stored as the integers 1 and 0 in a Yes/No parameter.
                            familyMgr.Set(familyParameter, (bool)value ? 1 : 0);
                        } 
                        else if (value is string) 
                        {
                            if(null == familyParameter)
                            {
                                familyParameter = _revitObjectFactory.NewFamilyParameter(uniqueName,
                                    revitCategory, RevitAPI.ParameterType.Text, false);
                            }
                            familyMgr.Set(familyParameter, (string)value);
                        } 
                        else if (value is int) 
                        {
                            if(null == familyParameter)
                            {
                                familyParameter = _revitObjectFactory.NewFamilyParameter(uniqueName,
                                    revitCategory, RevitAPI.ParameterType.Integer, false);
                            }

                            // The int is written only when the parameter stores integers or
                            // doubles. For any other storage type nothing is set, and the
                            // transaction still commits.
                            if (familyParameter.StorageType ==  RevitAPI.StorageType.Integer || 
                                familyParameter.StorageType == RevitAPI.StorageType.Double)
                            {
                                familyMgr.Set(familyParameter, (int)value);
                            }
                        } 
                        else if (value is decimal) 
                        {
                            if(null == familyParameter)
                            {
                                familyParameter = _revitObjectFactory.NewFamilyParameter(uniqueName,
                                    revitCategory, RevitAPI.ParameterType.Number, false);
                            }
                            // The decimal is formatted with the invariant culture, so 2.5m becomes
                            // "2.5" on any machine. SetValueString then parses it as display text
                            // for the parameter.
                            familyMgr.SetValueString(
                                familyParameter, ((decimal)value).ToString(System.Globalization.CultureInfo.InvariantCulture));
                        } 
                        else if (value is DateTime) 
                        {
                            if(null == familyParameter)
                            {
                                familyParameter = _revitObjectFactory.NewFamilyParameter(uniqueName,
                                    revitCategory, RevitAPI.ParameterType.Text, false);
                            }
                            // The DateTime is stored as text from ToString(), which follows the
                            // current culture's date format.
                            familyMgr.Set(familyParameter, (value).ToString());
                        } 
                        else if (value is double) 
                        {
                            if(null == familyParameter)
                            {
                                familyParameter = _revitObjectFactory.NewFamilyParameter(uniqueName,
                                    revitCategory, RevitAPI.ParameterType.Length, false);
                            }
                            // Doubles become Length parameters, and Set writes the raw number in
                            // Revit's internal units, with no conversion here.
                            familyMgr.Set(familyParameter, (double)value);
                        }
                        else if (value is Component.Parameter) 
                        {
                            Component.Parameter parameter = (Component.Parameter)value;
                            if(null == familyParameter)
                            {
                                // The unit text of the Component.Parameter decides the Revit
                                // parameter type through FamilyParameterCreator.
                                RevitAPI.ParameterType revitParameterType = FamilyParameterCreator.GetRevitParameterType(
                                    parameter.Units);

                                familyParameter = _revitObjectFactory.NewFamilyParameter(uniqueName,
                                    revitCategory, revitParameterType, false);
                            }
                            
                            // A string parameter takes the expression as literal text. Other
                            // storage types parse it through SetValueString.
                            if (familyParameter.StorageType == RevitAPI.StorageType.String) 
                            {
                                familyMgr.Set(familyParameter, parameter.Expression);
                            } 
                            else 
                            {
                                familyMgr.SetValueString(
                                     familyParameter, parameter.Expression);
                            }
                        }
                        _revitObjectFactory.CommitTransaction(trans, trans.GetName());
                    } 
                    catch (Exception)
                    {
                        // The rollback undoes this property's changes before the exception reaches
                        // the outer catch, which logs its message and moves on to the next
                        // property.
                        trans.RollBack();
                        throw;
                    }
                }
                catch (Exception ex)
                {
                    _logWriter.ReportError(bimComponentDescription.Id, ErrorDefinitions.ErrorCode.CreateBIMComponentDescriptionParameterError, ex.Message);
                }
            }
        }

        /// <summary>
        /// Maps a BIM property group name to a Revit parameter group. Matching is exact and
        /// case-sensitive; unknown names and null fall to the default branch and give PG_DATA.
        /// </summary>
        private RevitAPI.BuiltInParameterGroup BIMCategoryToRevitCategory(string bimCategory) 
        {
            switch (bimCategory) 
            {
                case "construction_type":
                    return RevitAPI.BuiltInParameterGroup.PG_CONSTRUCTION;
                case "dimensions":
                    return RevitAPI.BuiltInParameterGroup.PG_GEOMETRY;
                case "electrical":
                    return RevitAPI.BuiltInParameterGroup.PG_ELECTRICAL;
                case "electrical_loads":
                    return RevitAPI.BuiltInParameterGroup.PG_ELECTRICAL_LOADS;
                case "identity_data":
                    // Identity data has its own group.
                    return RevitAPI.BuiltInParameterGroup.PG_IDENTITY_DATA;
                case "mechanical":
                    return RevitAPI.BuiltInParameterGroup.PG_MECHANICAL;
                case "mechanical_airflow":
                    return RevitAPI.BuiltInParameterGroup.PG_MECHANICAL_AIRFLOW;
                case "materials_and_finishes":
                    return RevitAPI.BuiltInParameterGroup.PG_MATERIALS;
                case "plumbing":
                    return RevitAPI.BuiltInParameterGroup.PG_PLUMBING;
                default:
                    return RevitAPI.BuiltInParameterGroup.PG_DATA;
            }
        }
    }
}
