/*
 * Imports a DWG file into a Revit document through a 3D view and places the result with a
 * transform, all inside one transaction. ImportDWGFile checks the extension, and for family
 * documents switches 2D views to hidden-line style. It then finds or creates a 3D view, and
 * ImportDWGToView3D imports the file, copies the import with the transform and deletes the
 * untransformed original. On a Revit API failure the transaction is rolled back and the error
 * rethrown. A TransactionFailException is wrapped in the translator's own exception with an error
 * code.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Autodesk.Inventor.RFATranslator.Translate.Component.ErrorDefinitions;
using Autodesk.Inventor.RFATranslator.Translate.RevitServer.Utils;
using Autodesk.Revit.DB;

namespace Autodesk.Inventor.RFATranslator.Translate.RevitServer.Creators
{
	internal class DWGFileImporter
	{
		private IRevitObjectFactory _revitObjectFactory;

		private ICreatorLogWriter _logWriter;

		public DWGFileImporter(IRevitObjectFactory revitObjectFactory, ICreatorLogWriter logWriter)
		{
			_revitObjectFactory = revitObjectFactory;
			_logWriter = logWriter;
		}

		/// <summary>
		/// Returns false without touching the document when the extension is not .dwg
		/// (case-insensitive), and true after commit. For a family document with no 3D view, the
		/// import is skipped but the transaction still commits and true is returned.
		/// </summary>
		public bool ImportDWGFile(string dwgFilePath, Document revitDocument, Transform transform, bool IsRFA)
		{
			if (!string.Equals(System.IO.Path.GetExtension(dwgFilePath), ".dwg", StringComparison.OrdinalIgnoreCase))
			{
				return false;
			}
			try
			{
				Transaction transaction = _revitObjectFactory.NewTransaction("Import dwg file");
				transaction.Start();
				try
				{
					if (IsRFA)
					{
						// Only family documents get their 2D views restyled, and this happens
						// before the import inside the same transaction.
						Patch2DViews(_revitObjectFactory);
					}
					View3D any3DView = GetAny3DView(_revitObjectFactory, IsRFA);
					if (any3DView != null)
					{
						ImportDWGToView3D(revitDocument, dwgFilePath, any3DView, transform);
					}
					_revitObjectFactory.CommitTransaction(transaction, transaction.GetName());
				}
				catch (Autodesk.Revit.Exceptions.ApplicationException)
				{
					// Rolling back discards the partial import and view changes before the
					// original exception propagates.
					transaction.RollBack();
					throw;
				}
			}
			catch (TransactionFailException innerException)
			{
				// A TransactionFailException raised anywhere in the try block surfaces as
				// DerivedSubstituteGeometriesCreatorException with InventorDWGExportFailed.
				throw new DerivedSubstituteGeometriesCreatorException("Failed to import CAD file by Revit API", innerException, ErrorCode.InventorDWGExportFailed);
			}
			return true;
		}

		/// <summary>
		/// Sets hidden-line display on each printable non-3D view whose display style may be
		/// changed.
		/// </summary>
		private void Patch2DViews(IRevitObjectFactory revitObjectFactory)
		{
			FilteredElementCollector filteredElementCollector = revitObjectFactory.NewFilteredElementCollector();
			filteredElementCollector.OfClass(typeof(View));
			foreach (View item in filteredElementCollector.ToElements())
			{
				if (item.ViewType != ViewType.ThreeD && item.CanBePrinted && item.CanModifyDisplayStyle())
				{
					item.DisplayStyle = DisplayStyle.HLR;
				}
			}
		}

		/// <summary>
		/// For family documents the first 3D view is taken as it is. For projects only a printable
		/// 3D view qualifies, and an isometric view is created when none exists. The chosen view is
		/// switched to Realistic when allowed. The method can return null only for family
		/// documents.
		/// </summary>
		private View3D GetAny3DView(IRevitObjectFactory revitObjectFactory, bool IsRFA)
		{
			View3D result = null;
			FilteredElementCollector filteredElementCollector = revitObjectFactory.NewFilteredElementCollector();
			filteredElementCollector.OfClass(typeof(View3D));
			foreach (View3D item in filteredElementCollector.ToElements())
			{
				if (item.ViewType == ViewType.ThreeD)
				{
					if (IsRFA)
					{
						result = item;
						break;
					}
					if (item.CanBePrinted)
					{
						result = item;
						break;
					}
				}
			}
			if (!IsRFA && result == null)
			{
				result = CreateISOView(revitObjectFactory);
			}
			if (result != null && result.CanModifyDisplayStyle())
			{
				result.DisplayStyle = DisplayStyle.Realistic;
			}
			return result;
		}

		private View3D CreateISOView(IRevitObjectFactory revitObjectFactory)
		{
			// Keeps view family types of the three-dimensional family. First() throws
			// InvalidOperationException if the document has none.
			IEnumerable<ViewFamilyType> source = from m in revitObjectFactory.NewFilteredElementCollector().OfClass(typeof(ViewFamilyType)).Select((Element elem) => new
				{
					elem = elem,
					vftype = elem as ViewFamilyType
				})
				where m.vftype.ViewFamily == ViewFamily.ThreeDimensional
				select m.vftype;
			return revitObjectFactory.CreateIsometric(source.First().Id);
		}

		private void ImportDWGToView3D(Document revitDocument, string dwgFilePath, View3D view3D, Transform transform)
		{
			DWGImportOptions dwgImportOptions = new DWGImportOptions
			{
				AutoCorrectAlmostVHLines = true
			};
			// Import reports the new element through the out id. An invalid id means nothing was
			// imported, so no copy or delete follows.
			revitDocument.Import(dwgFilePath, dwgImportOptions, view3D, out ElementId elementId);
			if (!(elementId == ElementId.InvalidElementId))
			{
				List<ElementId> list = new List<ElementId>();
				list.Add(elementId);
				CopyPasteOptions copyPasteOptions = new CopyPasteOptions();
				// Copying with the transform places the geometry at the target location. Deleting
				// the original afterwards leaves only the transformed copy.
				ElementTransformUtils.CopyElements(revitDocument, list, revitDocument, transform, copyPasteOptions);
				revitDocument.Delete(elementId);
			}
		}
	}
}
