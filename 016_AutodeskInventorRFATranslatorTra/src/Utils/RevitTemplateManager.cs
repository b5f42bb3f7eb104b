/*
 * Builds full paths to Revit family and project template files from the Revit language, the
 * Inventor display unit and a template type. The constructor stores the application, language and
 * unit. GetRevitFamilyTemplate and GetRevitProjectTemplate pass these values to static helpers
 * that assemble a file name from a unit token, a name body and a three-letter language code.
 * Family templates are looked up in the application's FamilyTemplatePath, and project templates in
 * a Templates folder beside it. Imperial tokens are produced only for English_USA with imperial
 * display units; every other combination gets metric.
 */
using Autodesk.Inventor.RFATranslator.Translate.Component;
using Autodesk.Inventor.RFATranslator.Translate.Component.ErrorDefinitions;
using static Autodesk.Inventor.RFATranslator.Translate.Component.RFAExportSettings;
using Autodesk.Inventor.RFATranslator.Translate.Component.ShareMemory;
using Autodesk.Revit.ApplicationServices;
using System.Collections.Generic;
using System.IO;
using System.Text;

namespace Autodesk.Inventor.RFATranslator.Translate.RevitServer.Utils
{
	public class RevitTemplateManager : IRevitTemplateManager
	{
		private Autodesk.Revit.ApplicationServices.Application _application;

		private Autodesk.Revit.ApplicationServices.LanguageType _preferredLanguage;

		private Autodesk.Inventor.RFATranslator.Translate.Component.ShareMemory.InventorSharedData.DisplayUnit _invDisplayUnit;

		/// <summary>
		/// The format strings add the dot, so these extensions carry no leading dot.
		/// </summary>
		private const string FamilyTemplateFileName_Ext = "rft";

		private const string ProjectTemplateFileName_Ext = "rte";

		/// <summary>
		/// Example: FormBased with English_USA and imperial units gives
		/// Imperial_Generic_Model_Adaptive-ENU.rft under the family template path.
		/// </summary>
		public string GetRevitFamilyTemplate(Autodesk.Inventor.RFATranslator.Translate.Component.RFAExportSettings.RevitFamilyTemplateType templateType)
		{
			string familyTemplateFileNameBody = RevitTemplateManager.GetFamilyTemplateNameBody(templateType);
			return RevitTemplateManager.RevitFamilyTemplatePath(this._application, this._preferredLanguage, this._invDisplayUnit, familyTemplateFileNameBody);
		}

		public string GetRevitProjectTemplate()
		{
			// The project template body is fixed, so only the unit token and the language code
			// vary; for example, German gives Default_M_DEU.rte.
			string projectTemplateFileNameBody = "Default";
			return RevitTemplateManager.RevitProjectTemplatePath(this._application, this._preferredLanguage, this._invDisplayUnit, projectTemplateFileNameBody);
		}

		public RevitTemplateManager(Autodesk.Revit.ApplicationServices.Application application, Autodesk.Revit.ApplicationServices.LanguageType preferredLanguage, Autodesk.Inventor.RFATranslator.Translate.Component.ShareMemory.InventorSharedData.DisplayUnit invDisplayUnit)
		{
			this._application = application;
			this._preferredLanguage = preferredLanguage;
			this._invDisplayUnit = invDisplayUnit;
		}

		/// <summary>
		/// Builds a new dictionary on every call and maps each listed Revit language to its
		/// three-letter template code.
		/// </summary>
		private static string GetRevitLanguageCode(Autodesk.Revit.ApplicationServices.LanguageType languageType)
		{
			string text;
			if (new Dictionary<Autodesk.Revit.ApplicationServices.LanguageType, string>
			{
				{
					Autodesk.Revit.ApplicationServices.LanguageType.English_USA,
					"ENU"
				},
				{
					Autodesk.Revit.ApplicationServices.LanguageType.Brazilian_Portuguese,
					"PTB"
				},
				{
					Autodesk.Revit.ApplicationServices.LanguageType.Chinese_Simplified,
					"CHS"
				},
				{
					Autodesk.Revit.ApplicationServices.LanguageType.Chinese_Traditional,
					"CHT"
				},
				{
					Autodesk.Revit.ApplicationServices.LanguageType.Czech,
					"CSY"
				},
				{
					Autodesk.Revit.ApplicationServices.LanguageType.French,
					"FRA"
				},
				{
					Autodesk.Revit.ApplicationServices.LanguageType.German,
					"DEU"
				},
				{
					Autodesk.Revit.ApplicationServices.LanguageType.Italian,
					"ITA"
				},
				{
					Autodesk.Revit.ApplicationServices.LanguageType.Japanese,
					"JPN"
				},
				{
					Autodesk.Revit.ApplicationServices.LanguageType.Korean,
					"KOR"
				},
				{
					Autodesk.Revit.ApplicationServices.LanguageType.Polish,
					"PLK"
				},
				{
					Autodesk.Revit.ApplicationServices.LanguageType.Russian,
					"RUS"
				},
				{
					Autodesk.Revit.ApplicationServices.LanguageType.Spanish,
					"ESP"
				}
			}.TryGetValue(languageType, out text))
			{
				return text;
			}
			// Any language not in the dictionary uses the English code, so the file name points to
			// an English template.
			return "ENU";
		}

		private static string GetDisplayUnitStringForFamilyTemplate(Autodesk.Inventor.RFATranslator.Translate.Component.ShareMemory.InventorSharedData.DisplayUnit invDisplayUnit, Autodesk.Revit.ApplicationServices.LanguageType languageType)
		{
			// Imperial needs both English_USA and imperial display units; imperial units under any
			// other language still give Metric.
			if (Autodesk.Revit.ApplicationServices.LanguageType.English_USA == languageType && Autodesk.Inventor.RFATranslator.Translate.Component.ShareMemory.InventorSharedData.DisplayUnit.DisplayUnit_Imperial == invDisplayUnit)
			{
				return "Imperial";
			}
			return "Metric";
		}

		private static string GetDisplayUnitStringForProjectTemplate(Autodesk.Inventor.RFATranslator.Translate.Component.ShareMemory.InventorSharedData.DisplayUnit invDisplayUnit, Autodesk.Revit.ApplicationServices.LanguageType languageType)
		{
			// Follows the same rule as the family variant but returns the one-letter tokens used
			// in project template names.
			if (Autodesk.Revit.ApplicationServices.LanguageType.English_USA == languageType && Autodesk.Inventor.RFATranslator.Translate.Component.ShareMemory.InventorSharedData.DisplayUnit.DisplayUnit_Imperial == invDisplayUnit)
			{
				return "I";
			}
			return "M";
		}

		private static string GetFamilyTemplateNameBody(Autodesk.Inventor.RFATranslator.Translate.Component.RFAExportSettings.RevitFamilyTemplateType invTemplateType)
		{
			string result;
			// Only FormBased selects the adaptive generic model body; every other template type
			// uses the plain generic model body.
			if (Autodesk.Inventor.RFATranslator.Translate.Component.RFAExportSettings.RevitFamilyTemplateType.FormBased == invTemplateType)
			{
				result = "Generic_Model_Adaptive";
			}
			else
			{
				result = "Generic_Model";
			}
			return result;
		}

		private static string RevitFamilyTemplatePath(Autodesk.Revit.ApplicationServices.Application application, Autodesk.Revit.ApplicationServices.LanguageType preferredLanguage, Autodesk.Inventor.RFATranslator.Translate.Component.ShareMemory.InventorSharedData.DisplayUnit invDisplayUnit, string familyTemplateFileNameBody)
		{
			StringBuilder stringBuilder = new StringBuilder();
			// The file name pattern is unit_body-language.ext; for example, French with the plain
			// body gives Metric_Generic_Model-FRA.rft.
			stringBuilder.AppendFormat("{0}_{1}-{2}.{3}", new object[]
			{
				RevitTemplateManager.GetDisplayUnitStringForFamilyTemplate(invDisplayUnit, preferredLanguage),
				familyTemplateFileNameBody,
				RevitTemplateManager.GetRevitLanguageCode(preferredLanguage),
				FamilyTemplateFileName_Ext
			});
			string fileName = stringBuilder.ToString();
			return Path.Combine(application.FamilyTemplatePath, fileName);
		}

		private static string RevitProjectTemplatePath(Autodesk.Revit.ApplicationServices.Application application, Autodesk.Revit.ApplicationServices.LanguageType preferredLanguage, Autodesk.Inventor.RFATranslator.Translate.Component.ShareMemory.InventorSharedData.DisplayUnit invDisplayUnit, string projectTemplateFileNameBody)
		{
			// GetDirectoryName drops the last segment of FamilyTemplatePath, so the project folder
			// is a Templates folder beside that segment rather than inside it.
			string templateDirectory = Path.Combine(Path.GetDirectoryName(application.FamilyTemplatePath), "Templates");
			StringBuilder stringBuilder = new StringBuilder();
			// The pattern is body_unit_language.ext with a one-letter unit token, which differs in
			// order and separators from the family pattern.
			stringBuilder.AppendFormat("{0}_{1}_{2}.{3}", new object[]
			{
				projectTemplateFileNameBody,
				RevitTemplateManager.GetDisplayUnitStringForProjectTemplate(invDisplayUnit, preferredLanguage),
				RevitTemplateManager.GetRevitLanguageCode(preferredLanguage),
				ProjectTemplateFileName_Ext
			});
			string fileName = stringBuilder.ToString();
			return Path.Combine(templateDirectory, fileName);
		}
	}
}
