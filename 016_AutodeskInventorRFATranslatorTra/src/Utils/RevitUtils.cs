/*
 * Wraps the Revit document queries and edits the translator needs. These cover finding or creating
 * a view for dimensioning along a direction, hiding reference lines in 3D views, flattening sketch
 * and path curves, associating and setting parameters, and finding a reference plane by its
 * normal. Each edit runs in its own Transaction committed through CommitTransaction, which turns a
 * rolled-back commit into TransactionFailException. On a Revit ApplicationException the
 * transaction is rolled back and the exception rethrown. View lookup tries an existing plan or
 * elevation view first, then a section, then a newly created section, then a 3D view.
 */
using Autodesk.Revit.DB;
using System;
using System.Collections.Generic;
using System.Linq;

namespace Autodesk.Inventor.RFATranslator.Translate.RevitServer.Utils
{
	internal class RevitUtils : IRevitViewUtil, IRevitSketchUtil, IRevitParameterUtil, IRevitReferencePlaneUtil
	{
		/// <summary>
		/// Tests a view's ViewDirection against a direction; the method name of the delegate also
		/// decides how CreateSectionView orients a new section.
		/// </summary>
		private delegate bool DimensionViewChecker(View revitView, XYZ revitDirection);

		private Document _revitDocument;

		public RevitUtils(Document revitDocument)
		{
			this._revitDocument = revitDocument;
		}

		/// <summary>
		/// Looks for a view whose direction is perpendicular to the given direction, so that the
		/// direction lies in the view plane.
		/// </summary>
		public View GetDimensioningViewByCutDirection(XYZ revitDirection)
		{
			return this.GetDimensionView(revitDirection, new RevitUtils.DimensionViewChecker(this.NormalIsPerpendicularWithDirection));
		}

		/// <summary>
		/// Looks for a view whose direction is parallel or antiparallel to the given direction.
		/// </summary>
		public View GetDimensioningViewByNormalDirection(XYZ revitDirection)
		{
			return this.GetDimensionView(revitDirection, new RevitUtils.DimensionViewChecker(this.NormalIsCollinearWithDirection));
		}

		public void HideElements(ICollection<ElementId> elements, View view)
		{
			Transaction transaction = new Transaction(this._revitDocument);
			transaction.Start("Hide Elements");
			try
			{
				view.HideElements(elements);
				this.CommitTransaction(transaction);
			}
			catch (Autodesk.Revit.Exceptions.ApplicationException)
			{
				transaction.RollBack();
				throw;
			}
		}

		/// <summary>
		/// Hides the reference lines in each 3D view. A failure in one view is swallowed, so the
		/// remaining views are still processed.
		/// </summary>
		public void HideReferenceLinesIn3DViews()
		{
			FilteredElementCollector filteredElementCollector = new FilteredElementCollector(this._revitDocument);
			filteredElementCollector.OfClass(typeof(View3D));
			foreach (View view in filteredElementCollector.ToElements())
			{
				// Scoping the collector to the view id limits it to curve elements visible in that
				// view.
				FilteredElementCollector curveCollector = new FilteredElementCollector(this._revitDocument, view.Id);
				curveCollector.OfClass(typeof(CurveElement));
				// Non-model curves become null from the cast and are skipped by the
				// IsReferenceLine filter.
				ICollection<ElementId> elements = Enumerable.ToArray<ElementId>(Enumerable.Select<ModelCurve, ElementId>(Enumerable.Where<ModelCurve>(Enumerable.Select<Element, ModelCurve>(curveCollector.ToElements(), (Element curve) => curve as ModelCurve), (ModelCurve curve) => curve != null && curve.IsReferenceLine), (ModelCurve curve) => curve.Id));
				try
				{
					this.HideElements(elements, view);
				}
				catch (TransactionFailException)
				{
				}
				catch (Autodesk.Revit.Exceptions.ApplicationException)
				{
				}
			}
		}

		/// <summary>
		/// Flattens every loop of the sketch profile into one list in loop order, so loop
		/// boundaries are not kept.
		/// </summary>
		public IEnumerable<Curve> GetSketchCurves(Sketch revitSketch)
		{
			List<Curve> list = new List<Curve>();
			foreach (object curveArray in revitSketch.Profile)
			{
				foreach (Curve curve in ((CurveArray)curveArray))
				{
					list.Add(curve);
				}
			}
			return list;
		}

		/// <summary>
		/// Flattens all curve loops of the path into one list in the same way as GetSketchCurves.
		/// </summary>
		public IEnumerable<Curve> GetPath3dCurves(Path3d revitPath)
		{
			List<Curve> list = new List<Curve>();
			foreach (object curveArray in revitPath.AllCurveLoops)
			{
				foreach (Curve curve in ((CurveArray)curveArray))
				{
					list.Add(curve);
				}
			}
			return list;
		}

		/// <summary>
		/// get_Parameter can return null when the element lacks that built-in parameter, and the
		/// overload below then throws ArgumentNullException.
		/// </summary>
		public Parameter AssociateElementParameterToFamilyParameter(Element element, BuiltInParameter builtInParam, FamilyParameter familyParam)
		{
			if (null == element || null == familyParam)
			{
				throw new ArgumentNullException("Associate Element parameter argument is NULL.");
			}
			Parameter parameter = element.get_Parameter(builtInParam);
			this.AssociateElementParameterToFamilyParameter(parameter, familyParam);
			return parameter;
		}

		public void AssociateElementParameterToFamilyParameter(Parameter param, FamilyParameter familyParam)
		{
			if (null == param || null == familyParam)
			{
				throw new ArgumentNullException("Associate Element parameter argument is NULL.");
			}
			Transaction transaction = new Transaction(this._revitDocument, "AssociateElementParameterToFamilyParameter");
			transaction.Start();
			try
			{
				this._revitDocument.FamilyManager.AssociateElementParameterToFamilyParameter(param, familyParam);
				this.CommitTransaction(transaction);
			}
			catch (Autodesk.Revit.Exceptions.ApplicationException)
			{
				transaction.RollBack();
				throw;
			}
		}

		public bool SetParameterValue(Parameter param, ElementId value)
		{
			// Rejects both a null parameter and an InvalidElementId value with
			// ArgumentNullException.
			if (null == param || ElementId.InvalidElementId == value)
			{
				throw new ArgumentNullException("invalid arguments.");
			}
			Transaction transaction = new Transaction(this._revitDocument, "SetParameterValue");
			transaction.Start();
			bool result;
			try
			{
				// The bool from Set is returned only after the commit succeeds; a rolled-back
				// commit throws instead.
				result = param.Set(value);
				this.CommitTransaction(transaction);
			}
			catch (Autodesk.Revit.Exceptions.ApplicationException)
			{
				transaction.RollBack();
				throw;
			}
			return result;
		}

		/// <summary>
		/// Returns the first reference plane whose normal matches the given normal in either sense,
		/// and throws ApplicationException if none matches.
		/// </summary>
		public ReferencePlane GetOriginReferencePlane(XYZ normal)
		{
			FilteredElementCollector filteredElementCollector = new FilteredElementCollector(this._revitDocument);
			filteredElementCollector.OfClass(typeof(ReferencePlane));
			IEnumerable<ReferencePlane> referencePlanes = Enumerable.Select<Element, ReferencePlane>(filteredElementCollector.ToElements(), (Element refPlane) => refPlane as ReferencePlane);
			foreach (ReferencePlane referencePlane in referencePlanes)
			{
				// Both senses are accepted, so the normals (0,0,1) and (0,0,-1) find the same
				// plane.
				if (referencePlane.Normal.IsAlmostEqualTo(normal.Normalize()) || referencePlane.Normal.IsAlmostEqualTo(normal.Negate().Normalize()))
				{
					return referencePlane;
				}
			}
			throw new ApplicationException("RevitUtils.GetOriginReferencePlane");
		}

		private bool NormalIsCollinearWithDirection(View revitView, XYZ revitDirection)
		{
			// A zero cross product means the two vectors are parallel or antiparallel.
			return revitView.ViewDirection.CrossProduct(revitDirection).IsZeroLength();
		}

		private bool NormalIsPerpendicularWithDirection(View revitView, XYZ revitDirection)
		{
			// A dot product at zero means the view direction is perpendicular to the given
			// direction.
			return Autodesk.Inventor.RFATranslator.Translate.Component.ExtensionUtils.IsZero(revitView.ViewDirection.DotProduct(revitDirection));
		}

		private View GetDimensionView(XYZ revitDirection, RevitUtils.DimensionViewChecker checker)
		{
			FilteredElementCollector filteredElementCollector = new FilteredElementCollector(this._revitDocument);
			filteredElementCollector.OfClass(typeof(View));
			IEnumerable<View> views = Enumerable.Select<Element, View>(filteredElementCollector.ToElements(), (Element view) => view as View);
			// The first pass tries only elevation and floor plan views; if several match, the
			// first one from the collector is used.
			IEnumerable<View> planOrElevationViews = Enumerable.Where<View>(views, (View view) => (view.ViewType == ViewType.Elevation || view.ViewType == ViewType.FloorPlan) && checker.Invoke(view, revitDirection));
			if (Enumerable.Count<View>(planOrElevationViews) > 0)
			{
				return Enumerable.First<View>(planOrElevationViews);
			}
			IEnumerable<View> sectionViews = Enumerable.Take<View>(Enumerable.Where<View>(views, (View view) => view.ViewType == ViewType.Section && checker.Invoke(view, revitDirection)), 1);
			if (Enumerable.Count<View>(sectionViews) > 0)
			{
				return Enumerable.First<View>(sectionViews);
			}
			try
			{
				// Passes true only when the collinear checker was supplied, so the new section
				// looks along the direction; otherwise it looks across it. Creation failures fall
				// through to the 3D view fallback.
				return this.CreateSectionView(revitDirection, "NormalIsCollinearWithDirection" == checker.Method.Name);
			}
			catch (ApplicationException)
			{
			}
			catch (Autodesk.Revit.Exceptions.ApplicationException)
			{
			}
			IEnumerable<View> threeDViews = Enumerable.Where<View>(views, (View view) => ViewType.ThreeD == view.ViewType);
			if (Enumerable.Count<View>(threeDViews) > 0)
			{
				return Enumerable.First<View>(threeDViews);
			}
			// Reached only when no view matches, section creation fails and the document has no 3D
			// view.
			throw new ApplicationException("RevitUtils.GetViewByCondition");
		}

		private View CreateSectionView(XYZ revitDirection, bool isParallelDirection)
		{
			FilteredElementCollector filteredElementCollector = new FilteredElementCollector(this._revitDocument);
			filteredElementCollector.OfClass(typeof(ViewFamilyType));
			IEnumerable<ViewFamilyType> sectionViewFamilyTypes = from elem in filteredElementCollector.ToElements()
				let type = elem as ViewFamilyType
				where type.ViewFamily == ViewFamily.Section
				select type;
			if (Enumerable.Count<ViewFamilyType>(sectionViewFamilyTypes) == 0)
			{
				throw new ApplicationException("Fail to retrieve section view family type");
			}
			// The helper axis is BasisX unless the direction is parallel to it, which keeps the
			// cross products below from being zero.
			XYZ basisY = (!revitDirection.CrossProduct(XYZ.BasisX).IsZeroLength()) ? XYZ.BasisX : XYZ.BasisY;
			XYZ basisZ = null;
			if (isParallelDirection)
			{
				// Example: direction (0,0,1) gives basisZ (0,0,1), viewBasisY = Z x X = (0,1,0)
				// and basisX = (1,0,0), a right-handed frame.
				basisZ = revitDirection;
			}
			else
			{
				// Example: direction (0,0,1) gives basisZ = X x Z = (0,-1,0), viewBasisY (0,0,1)
				// and basisX (1,0,0), so the direction runs along the view's up axis.
				basisZ = basisY.CrossProduct(revitDirection).Normalize();
			}
			XYZ viewBasisY = basisZ.CrossProduct(basisY).Normalize();
			XYZ basisX = viewBasisY.CrossProduct(basisZ).Normalize();
			Transform identity = Transform.Identity;
			identity.Origin = XYZ.Zero;
			identity.BasisX = basisX;
			identity.BasisY = viewBasisY;
			identity.BasisZ = basisZ;
			BoundingBoxXYZ sectionBox = new BoundingBoxXYZ();
			sectionBox.Transform = identity;
			Transaction transaction = new Transaction(this._revitDocument);
			transaction.Start("Create Section");
			ViewSection result;
			try
			{
				// Uses the first section view family type the collector returns.
				result = ViewSection.CreateSection(this._revitDocument, Enumerable.First<ViewFamilyType>(sectionViewFamilyTypes).Id, sectionBox);
				this.CommitTransaction(transaction);
			}
			catch (Autodesk.Revit.Exceptions.ApplicationException)
			{
				transaction.RollBack();
				throw;
			}
			return result;
		}

		private void CommitTransaction(Transaction transaction)
		{
			// Only a RolledBack status raises an exception; any other status returned by Commit
			// passes without error.
			TransactionStatus status = transaction.Commit();
			if (TransactionStatus.RolledBack == status)
			{
				throw new TransactionFailException(transaction.GetName());
			}
		}
	}
}
