/*
 * Turns a request for substitute geometry into a DWG import. Create builds a DWGFileImporter with
 * the shared factory and log writer and forwards the path, document, transform and family flag.
 */
using Autodesk.Inventor.RFATranslator.Translate.RevitServer.Utils;
using Autodesk.Revit.DB;

namespace Autodesk.Inventor.RFATranslator.Translate.RevitServer.Creators
{
	internal class DerivedSubstituteGeometriesCreator : IDerivedSubstituteGeometriesCreator
	{
		private IRevitObjectFactory _revitObjectFactory;

		private ICreatorLogWriter _logWriter;

		public DerivedSubstituteGeometriesCreator(IRevitObjectFactory revitObjectFactory, ICreatorLogWriter logWriter)
		{
			_revitObjectFactory = revitObjectFactory;
			_logWriter = logWriter;
		}

		public void Create(string dwgFilePath, Document revitDocument, Transform transform, bool IsRFA)
		{
			DWGFileImporter dwgFileImporter = new DWGFileImporter(_revitObjectFactory, _logWriter);
			// The importer's bool result is discarded, so a path without the .dwg extension ends
			// with no import and no error. Exceptions from the import propagate.
			dwgFileImporter.ImportDWGFile(dwgFilePath, revitDocument, transform, IsRFA);
		}
	}
}
