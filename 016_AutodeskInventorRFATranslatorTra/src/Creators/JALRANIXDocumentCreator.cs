/*
 * Returns the building component document named by JALRANIXFilename in ADSKIFCExportSettings,
 * opened through the Revit application, instead of building a family.
 */
using System;
using Autodesk.Revit.DB;
using Autodesk.Revit.ApplicationServices;
using Autodesk.Inventor.RFATranslator.Translate.Component;
using Autodesk.Inventor.RFATranslator.Translate.RevitServer.Utils;

namespace Autodesk.Inventor.RFATranslator.Translate.RevitServer.Creators
{
    internal class JALRANIXDocumentCreator : IDocumentCreator
    {
        private Autodesk.Revit.ApplicationServices.Application _application = null;
        private ICreatorLogWriter _logWriter = null;

        #region Constructors

        public JALRANIXDocumentCreator(Autodesk.Revit.ApplicationServices.Application application, ICreatorLogWriter logWriter)
        {
            _application = application;
            _logWriter = logWriter;
        }

        #endregion

        #region IDocumentCreater interface implementation

        public Document Create(RevitExportSettings exportSettings)
        {
            // Any settings type other than ADSKIFCExportSettings throws before Revit is called.
            var settings = exportSettings as ADSKIFCExportSettings;
            if (settings == null)
            {
                throw new ApplicationException("Wrong export settings.");
            }
            string filename = settings.JALRANIXFilename;
            // The file is not checked here, so any exception Revit raises while opening it reaches
            // the caller.
            return _application.OpenBuildingComponentDocument(filename);
        }

        #endregion
    }
}
