/*
 * Turns a family document into a new project document holding one placed instance of each family
 * type, so project-based exporters can use it. Create makes a project from the template manager's
 * project template, loads the family into it and places the instances in one transaction.
 */
using Autodesk.Inventor.RFATranslator.Translate.RevitServer.Utils;
using Autodesk.Revit.ApplicationServices;
using Autodesk.Revit.DB;
using Autodesk.Revit.DB.Structure;

namespace Autodesk.Inventor.RFATranslator.Translate.RevitServer.Creators
{
	internal class FamilyToRVTAdapter : IDocumentExportAdapter
	{
		private Application _application;

		private IRevitTemplateManager _templateManager;

		private ICreatorLogWriter _logWriter;

		public FamilyToRVTAdapter(Application application, IRevitTemplateManager templateManager, ICreatorLogWriter logWriter)
		{
			_application = application;
			_templateManager = templateManager;
			_logWriter = logWriter;
		}

		public Document Create(Document sourceDocument)
		{
			if (sourceDocument == null)
			{
				throw new System.ApplicationException("Invalid arg: family document");
			}
			string revitProjectTemplate = _templateManager.GetRevitProjectTemplate();
			Document document = _application.NewProjectDocument(revitProjectTemplate);
			// Loading happens outside the transaction; a null family aborts before any instance is
			// placed.
			Family family = sourceDocument.LoadFamily(document);
			if (family == null)
			{
				throw new System.ApplicationException("Failed to load family into project.");
			}
			Transaction transaction = new Transaction(document, "New family instance");
			transaction.Start();
			try
			{
				// Instances are laid out along X, 10 units apart: the first at (0,0,0), the second
				// at (10,0,0), the third at (20,0,0).
				double x = 0.0;
				double y = 0.0;
				double z = 0.0;
				foreach (ElementId familySymbolId in family.GetFamilySymbolIds())
				{
					FamilySymbol familySymbol = family.Document.GetElement(familySymbolId) as FamilySymbol;
					// A family symbol must be activated before Revit can place an instance of it.
					familySymbol.Activate();
					XYZ location = new XYZ(x, y, z);
					document.Create.NewFamilyInstance(location, familySymbol, StructuralType.NonStructural);
					x += 10.0;
				}
				if (transaction.Commit() == TransactionStatus.RolledBack)
				{
					throw new TransactionFailException("Failed to new family instance");
				}
			}
			catch (Autodesk.Revit.Exceptions.ApplicationException)
			{
				// Rolls back Revit API errors so the project keeps no half-placed instances, then
				// rethrows. The new project document is not closed here.
				transaction.RollBack();
				throw;
			}
			return document;
		}
	}
}
