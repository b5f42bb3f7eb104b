/*
 * Hands out creator objects that share one Revit object factory, element manager, utilities and
 * log writer, so each creator works against the same document through common services. Every Get
 * method returns a new instance on each call. The connector creator is assembled from an absolute
 * location creator, which is built on its own matrix creator.
 */
using Autodesk.Inventor.RFATranslator.Translate.Component;
using Autodesk.Inventor.RFATranslator.Translate.RevitServer.Utils;
using Autodesk.Revit.ApplicationServices;
using Autodesk.Revit.DB;

namespace Autodesk.Inventor.RFATranslator.Translate.RevitServer.Creators
{
	internal class DerivedSubstituteFamilyCreatorFactory : IDerivedSubstituteFamilyCreatorFactory
	{
		private Document _document;

		private Application _application;

		private ElementManager _elementManager;

		private IRevitElementManager _revitElementManager;

		private IRevitObjectFactory _revitObjectFactory;

		private ICreatorLogWriter _logWriter;

		private RevitFailuresProcessor _creatorFailuresProcessor;

		private RevitUtils _revitUtils;

		/// <summary>
		/// Only stores the dependencies; no creator exists until a Get method is called.
		/// </summary>
		public DerivedSubstituteFamilyCreatorFactory(Document document, Application application, ElementManager elementManager, IRevitElementManager revitElementManager, IRevitObjectFactory revitObjectFactory, RevitUtils revitUtils, ICreatorLogWriter logWriter, RevitFailuresProcessor creatorFailuresProcessor)
		{
			_document = document;
			_application = application;
			_elementManager = elementManager;
			_revitElementManager = revitElementManager;
			_revitObjectFactory = revitObjectFactory;
			_logWriter = logWriter;
			_creatorFailuresProcessor = creatorFailuresProcessor;
			_revitUtils = revitUtils;
		}

		public IDerivedSubstituteGeometriesCreator GetGeometriesCreator()
		{
			return new DerivedSubstituteGeometriesCreator(_revitObjectFactory, _logWriter);
		}

		public IXYZCreator GetXYZCreator()
		{
			return new XYZCreator(_revitObjectFactory, _logWriter);
		}

		public IMatrixCreator GetMatrixCreator()
		{
			return new MatrixCreator(_revitObjectFactory, _logWriter);
		}

		public IConnectorCreator GetConnectorCreator()
		{
			// This MatrixCreator is a separate instance from any returned by GetMatrixCreator.
			IConnectorLocationCreator locationCreator = new AbsoluteConnectorLocationCreator(_revitObjectFactory, GetMatrixCreator(), _logWriter);
			return new ConnectorCreator(_revitObjectFactory, _revitElementManager, null, locationCreator, _revitUtils, _logWriter);
		}

		public IConnectorLinkCreator GetConnectorLinkCreator()
		{
			// The link and family-parameter creators also receive the Revit element manager, while
			// the geometry, XYZ, matrix and description creators get only the factory and log
			// writer.
			return new ConnectorLinkCreator(_revitObjectFactory, _revitElementManager, _logWriter);
		}

		public IComponentDescriptionCreator GetComponentDescriptionCreator()
		{
			return new ComponentDescriptionCreator(_revitObjectFactory, _logWriter);
		}

		public IFamilyParameterCreator GetFamilyParameterCreator()
		{
			return new FamilyParameterCreator(_revitObjectFactory, _revitElementManager, _logWriter);
		}
	}
}
