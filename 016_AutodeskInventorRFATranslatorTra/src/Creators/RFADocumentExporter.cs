/*
 * Saves a family document as an .rfa file at the settings path, using the first 3D view as the
 * preview image when one exists. Export sets Converting while working, SaveRevitFileFailed when
 * Revit cannot save, SaveRVTFileFailed on file-system errors, and Success otherwise. The document
 * is closed without saving modifications at the end of the try block.
 */
using System;
using System.IO;
using Autodesk.Inventor.RFATranslator.Translate.Component;
using Autodesk.Inventor.RFATranslator.Translate.Component.ShareMemory;
using static Autodesk.Inventor.RFATranslator.Translate.Component.ShareMemory.RevitSharedData;
using Autodesk.Inventor.RFATranslator.Translate.RevitServer.Utils;
using Autodesk.Revit.ApplicationServices;
using Autodesk.Revit.DB;

namespace Autodesk.Inventor.RFATranslator.Translate.RevitServer.Creators
{
	internal class RFADocumentExporter : IDocumentExporter
	{
		/// <summary>
		/// Used only to build the object factory in GetPreviewView.
		/// </summary>
		private Application _application;

		public void Export(Document revitDocument, RevitExportSettings exportSettings, out RevitRunningStatus runningStatus)
		{
			RFAExportSettings rfaExportSettings = exportSettings as RFAExportSettings;
			if (rfaExportSettings == null)
			{
				throw new ApplicationException("Wrong export settings.");
			}
			string filePath = rfaExportSettings.FilePath;
			runningStatus = RevitRunningStatus.Converting;
			try
			{
				// An existing file is deleted first; an IOException from this step maps to
				// SaveRVTFileFailed.
				if (File.Exists(filePath))
				{
					File.Delete(filePath);
				}
				try
				{
					SaveAsOptions saveAsOptions = new SaveAsOptions();
					View3D previewView = GetPreviewView(revitDocument);
					// Without a 3D view, SaveAs keeps its default preview setting.
					if (previewView != null)
					{
						saveAsOptions.PreviewViewId = previewView.Id;
					}
					revitDocument.SaveAs(filePath, saveAsOptions);
				}
				catch (Autodesk.Revit.Exceptions.ApplicationException ex)
				{
					runningStatus = RevitRunningStatus.SaveRevitFileFailed;
					throw new ApplicationException("Failed to save Revit document.", ex);
				}
				runningStatus = RevitRunningStatus.Success;
			}
			catch (IOException)
			{
				runningStatus = RevitRunningStatus.SaveRVTFileFailed;
				throw;
			}
			finally
			{
				// Closing here means the caller's document cannot be reused after Export.
				revitDocument.Close(saveModified: false);
			}
		}

		public RFADocumentExporter(Application application)
		{
			_application = application;
		}

		/// <summary>
		/// Returns the first View3D whose ViewType is ThreeD, or null. Unlike the project branch of
		/// the DWG importer, printability is not checked.
		/// </summary>
		private View3D GetPreviewView(Document familyDocument)
		{
			View3D result = null;
			IRevitObjectFactory revitObjectFactory = new RevitObjectFactory(familyDocument, _application.Create);
			FilteredElementCollector filteredElementCollector = revitObjectFactory.NewFilteredElementCollector();
			filteredElementCollector.OfClass(typeof(View3D));
			foreach (View3D item in filteredElementCollector.ToElements())
			{
				if (item.ViewType == ViewType.ThreeD)
				{
					result = item;
					break;
				}
			}
			return result;
		}
	}
}
