/*
 * Turns translator parameters into Revit family parameters and fills in their values. Create first
 * maps the parameter's units to a Revit ParameterType through GetRevitParameterType. It then has
 * the factory create the parameter in the PG_DATA group, registers it with the element manager
 * under the translator id, and sets its value through the FamilyManager. SetParameterFormula is a
 * separate static step that finds the parameter by name, so it only has an effect once a parameter
 * with that name exists in the family.
 */
using System;
using System.Linq;
using System.Globalization;
using Autodesk.Revit.DB;
using Autodesk.Inventor.RFATranslator.Translate.Component;
using Autodesk.Inventor.RFATranslator.Translate.RevitServer.Utils;
using Parameter = Autodesk.Inventor.RFATranslator.Translate.Component.Parameter;
using ErrorDefinitions = Autodesk.Inventor.RFATranslator.Translate.Component.ErrorDefinitions;

namespace Autodesk.Inventor.RFATranslator.Translate.RevitServer.Creators
{
    internal class FamilyParameterCreator : IFamilyParameterCreator
    {
        /// <summary>
        /// The constructor stores these collaborators without null checks. The factory creates the
        /// Revit parameter, and the element manager keeps that parameter mapped to the translator's
        /// parameter id.
        /// </summary>
        private IRevitObjectFactory _revitObjectFactory;
        private IRevitElementManager _revitElementManager;
        private ICreatorLogWriter _logWriter;
        public FamilyParameterCreator(
            IRevitObjectFactory revitObjectFactory,
            IRevitElementManager revitElementManager,
            ICreatorLogWriter logWriter)
        {
            _revitObjectFactory = revitObjectFactory;
            _revitElementManager = revitElementManager;
            _logWriter = logWriter;
        }

        public FamilyParameter Create(Parameter param, FamilyManager familyMgr)
        {
            // The Revit type is chosen before anything is created, and units without a listed
            // mapping come back as Number, so an unmapped unit does not by itself stop creation.
            ParameterType type = GetRevitParameterType(param.Units);
            FamilyParameter revitParam = null;

            try
            {
                // Creation and registration share one try. A Revit ApplicationException from
                // either one is wrapped in FamilyParameterCreatorException with
                // FAMILY_ADD_PARAMETER_FAILED, which the outer catch logs and rethrows, so the
                // caller gets no parameter back.
                try
                {
                    revitParam = _revitObjectFactory.NewFamilyParameter(
                        param.Name,
                        BuiltInParameterGroup.PG_DATA,
                        type,
                        false);

                    _revitElementManager.RegisterFamilyParameter(param.Id, revitParam);
                }
                catch (Autodesk.Revit.Exceptions.ApplicationException e)
                {
                    throw new FamilyParameterCreatorException(
                        "FamilyParameterCreator.Create",
                        e,
                        ErrorDefinitions.ErrorCode.FAMILY_ADD_PARAMETER_FAILED);
                }


                // Failing to set the value is not fatal. The error is logged under the parameter
                // id with FAMILY_SET_PARAMETER_VALUE_FAILED, and the parameter that was already
                // created is still returned without the value.
                try
                {
                    if (param.Units == Parameter.UnitsType.UT_Text)
                    {
                        familyMgr.Set(revitParam, param.TextValue);
                    }
                    else if (param.Units == Parameter.UnitsType.UT_YesNo)
                    {
                        // Yes/No parameters take an integer, so true is stored as 1 and false as
                        // 0.
                        familyMgr.Set(revitParam, param.BooleanValue ? 1 : 0);
                    }
                    else
                    {
                        // This builds a string such as "6 in" from the numeric value, a space and
                        // the unit symbol. ToString uses the invariant culture, so the decimal
                        // separator is always a period.
                        string valueString = param.NumericalValue.ToString(CultureInfo.InvariantCulture) + " " +
                            RevitUnitsUtils.RevitSymbolForRevitStandardUnits(param.Units);
                        // Passing the value as text with its unit symbol lets Revit parse the
                        // symbol and convert the number itself, instead of the code handing over a
                        // raw double.
                        familyMgr.SetValueString(revitParam, valueString);
                    }

                }
                catch (Autodesk.Revit.Exceptions.ApplicationException)
                {
                    _logWriter.ReportError(
                        param.Id,
                        ErrorDefinitions.ErrorCode.FAMILY_SET_PARAMETER_VALUE_FAILED,
                        "FamilyParameterCreator.Create");
                }
                // This point is reached after a successful creation even when the value could not
                // be set.
                return revitParam;
            }
            catch (FamilyParameterCreatorException e)
            {
                // Only the wrapped creation failure is logged here. Any other exception type
                // leaves the method without a log entry, and rethrowing with throw keeps the
                // original stack trace.
                _logWriter.ReportError(param.Id, e.ErrorCode, e.Message);
                throw;
            }
        }

        // If the parameter associated with the creator involves a formula
        //   then call the revit FamilyManager to append it.
        //   While FamilyManger.Set will also set the formula, it will be
        //   in one line, i.e.  ExtrudeWall3:Length and Height={6 in} and Width={8 in}
        //   while SetFormula does the split on different lines, i.e.
        //   ExtrudeWall3:Length={6 in}
        //   ExtrudeWall3:Height={6 in}
        //   ExtrudeWall3:Width={8 in}
        // The split one allows us to see from Family Types property dialog
        //   that there are Width and Height parameters are derived from Length
        //   (which will light up if SpreadSheet is present example)
        public static void SetParameterFormula(FamilyManager familyMgr,
            Parameter param,
            ICreatorLogWriter logWriter)
        {
            // Non-formula parameters are skipped. A formula parameter whose name is not found in
            // the family is also skipped silently, with nothing logged.
            if (param.IsFormulaExpression)
            {
                FamilyParameter revitParam = familyMgr.get_Parameter(param.Name);
                if (revitParam == null)
                {
                    return;
                }

                try
                {
                    // The whole expression string is handed to Revit to parse. A rejected formula
                    // is logged with FAMILY_SET_FORMULA_FAILED and is not rethrown.
                    familyMgr.SetFormula(revitParam, param.Expression);
                }
                catch (Autodesk.Revit.Exceptions.ApplicationException)
                {
                    logWriter.ReportError(
                        param.Id,
                        ErrorDefinitions.ErrorCode.FAMILY_SET_FORMULA_FAILED,
                        "FamilyParameterCreator.SetParameterFormula");
                }
            }
        }



        /// <summary>
        /// Maps each translator unit kind to the Revit parameter type that holds that kind of
        /// value. Several map to differently named Revit types: UT_Pressure becomes Stress, UT_Time
        /// becomes Period and UT_Temperature becomes HVACTemperature. Any value without a case
        /// falls to default and yields Number, the same result as UT_GenericMeasurement.
        /// </summary>
        public static ParameterType GetRevitParameterType(
            Parameter.UnitsType eUnitsType)
        {
            ParameterType revitType;
            switch (eUnitsType)
            {
                case Parameter.UnitsType.UT_YesNo:
                    revitType = ParameterType.YesNo;
                    break;
                case Parameter.UnitsType.UT_Text:
                    revitType = ParameterType.Text;
                    break;

                // Revit doesn't have generic measurement
                //   -> use Number as a substitude
                case Parameter.UnitsType.UT_GenericMeasurement:
                    revitType = ParameterType.Number;
                    break;

                case Parameter.UnitsType.UT_Length:
                    revitType = ParameterType.Length;
                    break;

                case Parameter.UnitsType.UT_Angle:
                    revitType = ParameterType.Angle;
                    break;

                case Parameter.UnitsType.UT_Area:
                    revitType = ParameterType.Area;
                    break;

                case Parameter.UnitsType.UT_Volume:
                    revitType = ParameterType.Volume;
                    break;

                case Parameter.UnitsType.UT_Density:
                    revitType = ParameterType.MassDensity;
                    break;

                case Parameter.UnitsType.UT_Mass:
                    revitType = ParameterType.Mass;
                    break;

                case Parameter.UnitsType.UT_Time:
                    revitType = ParameterType.Period;
                    break;

                case Parameter.UnitsType.UT_Temperature:
                    revitType = ParameterType.HVACTemperature;
                    break;

                case Parameter.UnitsType.UT_Velocity:
                    revitType = ParameterType.HVACVelocity;
                    break;

                case Parameter.UnitsType.UT_Force:
                    revitType = ParameterType.Force;
                    break;

                case Parameter.UnitsType.UT_Pressure:
                    revitType = ParameterType.Stress;
                    break;

                case Parameter.UnitsType.UT_Power:
                    revitType = ParameterType.HVACPower;
                    break;

                case Parameter.UnitsType.UT_Energy:
                    revitType = ParameterType.HVACEnergy;
                    break;

                case Parameter.UnitsType.UT_ElectricalCurrent:
                    revitType = ParameterType.ElectricalCurrent;
                    break;

                case Parameter.UnitsType.UT_ElectricalVoltage:
                    revitType = ParameterType.ElectricalPotential;
                    break;

                case Parameter.UnitsType.UT_Frequency:
                    revitType = ParameterType.ElectricalFrequency;
                    break;

                default:
                    revitType = ParameterType.Number;
                    break;
            }

            return revitType;
        }

    }
}
