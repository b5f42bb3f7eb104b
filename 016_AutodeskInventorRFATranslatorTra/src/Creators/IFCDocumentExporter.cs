/*
 * Exports a Revit document to an IFC file at the path in the export settings, reporting progress
 * through the out status. When an adapter is supplied, the document is first converted by it and
 * that result is what gets exported. The document is saved under a random .rvt name in the temp
 * folder, then exported inside a transaction using the IFC version mapped by RevitAPISupport. Once
 * inside the try block, the input document and any adapter-made document are closed without
 * saving, whatever the outcome.
 */
using System;
using System.IO;
using Autodesk.Inventor.RFATranslator.Translate.Component;
using Autodesk.Inventor.RFATranslator.Translate.Component.ShareMemory;
using static Autodesk.Inventor.RFATranslator.Translate.Component.ShareMemory.RevitSharedData;
using Autodesk.Inventor.RFATranslator.Translate.RevitServer.Utils;
using Autodesk.Revit.DB;

namespace Autodesk.Inventor.RFATranslator.Translate.RevitServer.Creators
{
	internal class IFCDocumentExporter : IDocumentExporter
	{
		/// <summary>
		/// Null means the given document is exported directly.
		/// </summary>
		private IDocumentExportAdapter _DocumentExportAdapter;

		public void Export(Document revitDocument, RevitExportSettings exportSettings, out RevitRunningStatus runningStatus)
		{
			Document document = revitDocument;
			if (_DocumentExportAdapter != null)
			{
				document = _DocumentExportAdapter.Create(revitDocument);
			}
			IFCExportSettings ifcExportSettings = exportSettings as IFCExportSettings;
			if (ifcExportSettings == null)
			{
				throw new System.ApplicationException("Wrong export settings.");
			}
			string filePath = ifcExportSettings.FilePath;
			runningStatus = RevitRunningStatus.Converting;
			try
			{
				// Any existing output file is removed first. An IOException here or later sets
				// SaveRVTFileFailed.
				if (File.Exists(filePath))
				{
					File.Delete(filePath);
				}
				string tempPath = Path.GetTempPath();
				// The "N" format yields 32 hex digits without hyphens, giving a unique name such
				// as that plus ".rvt" in the temp folder.
				string tempFilePath = Guid.NewGuid().ToString("N");
				tempFilePath += ".rvt";
				tempFilePath = Path.Combine(tempPath, tempFilePath);
				try
				{
					document.SaveAs(tempFilePath);
				}
				catch (Autodesk.Revit.Exceptions.ApplicationException ex)
				{
					runningStatus = RevitRunningStatus.SaveRevitFileFailed;
					throw new System.ApplicationException("Failed to save Revit document.", ex);
				}
				Transaction transaction = new Transaction(document, "Export as IFC");
				transaction.Start();
				try
				{
					string directoryName = Path.GetDirectoryName(filePath);
					string name = Path.GetFileName(filePath);
					IFCExportOptions ifcExportOptions = new IFCExportOptions();
					// Maps the translator's version value to Revit's IFC version, or reports it as
					// unsupported.
					if (!RevitAPISupport.IFCFileVersionSupport(ifcExportSettings.FileVersion, out var ifcFileVersion))
					{
						throw new System.ApplicationException("IFC File Version not supported" + ifcExportSettings.FileVersion);
					}
					ifcExportOptions.FileVersion = ifcFileVersion;
					document.Export(directoryName, name, ifcExportOptions);
					if (transaction.Commit() == TransactionStatus.RolledBack)
					{
						throw new TransactionFailException("Failed to new family instance");
					}
				}
				catch (Autodesk.Revit.Exceptions.ApplicationException ex2)
				{
					transaction.RollBack();
					runningStatus = RevitRunningStatus.SaveRevitFileFailed;
					throw new System.ApplicationException("Failed to export rvt file to IFC.", ex2);
				}
				// Success is set only after both the save and the export have completed.
				runningStatus = RevitRunningStatus.Success;
			}
			catch (IOException)
			{
				runningStatus = RevitRunningStatus.SaveRVTFileFailed;
				throw;
			}
			finally
			{
				// The caller's document is closed even on success, so it cannot be used after
				// Export returns.
				revitDocument.Close(saveModified: false);
				if (_DocumentExportAdapter != null)
				{
					document.Close(saveModified: false);
				}
			}
		}

		public IFCDocumentExporter(IDocumentExportAdapter documentExportAdapter)
		{
			_DocumentExportAdapter = documentExportAdapter;
		}
	}
}
