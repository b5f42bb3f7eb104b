/*
 * Wraps the Revit calls the translator uses to build and change one family document. Most methods
 * pass their arguments straight to the document's FamilyCreate factory, the creation application,
 * the FamilyManager or a static Revit helper (ElementTransformUtils, Arc, Line, SketchPlane,
 * Material), and return what that call makes or finds. The only state is the document and creation
 * application given to the constructor, so everything made here lands in that one document. Revit
 * accepts document changes only inside an open transaction: NewTransaction starts one, and
 * CommitTransaction turns a rollback into a TransactionFailException. RevitUnitsUtils stands apart
 * and maps each unit kind to a fixed symbol string.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Autodesk.Revit.DB;
using Autodesk.Revit.DB.Electrical;
using Autodesk.Revit.DB.Mechanical;
using Autodesk.Revit.DB.Plumbing;
using AssetWrapper = Autodesk.Inventor.RFATranslator.Translate.RevitServer.RevitAPIWrapper.AssetWrapper;

namespace Autodesk.Inventor.RFATranslator.Translate.RevitServer.Utils
{
    /// <summary>
    /// Creates and looks up the host's elements in one family document, through the document's
    /// family item factory and the creation application.
    /// </summary>
    internal class RevitObjectFactory : IRevitObjectFactory
    {
        /// <summary>
        /// The family-only members used below (FamilyCreate, OwnerFamily, FamilyManager) expect
        /// this to be a family document.
        /// </summary>
        private readonly Document _document;
        private readonly Autodesk.Revit.Creation.Application _creation;

        public RevitObjectFactory(Document document, Autodesk.Revit.Creation.Application creationApplication)
        {
            _document = document;
            _creation = creationApplication;
        }

        /// <summary>
        /// Reads the document's FamilyCreate on every use rather than keeping its own copy.
        /// </summary>
        private Autodesk.Revit.Creation.FamilyItemFactory Create { get { return _document.FamilyCreate; } }

        /// <summary>
        /// The `as T` cast gives null both for a missing element and for one of another type, so
        /// callers must test for null; GetFamilyAppearance depends on this.
        /// </summary>
        public T GetElement<T>(ElementId elementId) where T : Element { return _document.GetElement(elementId) as T; }
        public T GetElement<T>(Reference elementRef) where T : Element { return _document.GetElement(elementRef) as T; }

        public void SetElementInvisible(CombinableElement combineElement) { combineElement.Visible = false; }

        public void SetFamilyCategory(BuiltInCategory builtInCategory, string omniClassNumber)
        {
            // A null or empty omniClassNumber changes only the category and leaves the
            // OMNICLASS_CODE parameter as it was.
            _document.OwnerFamily.FamilyCategory = Category.GetCategory(_document, builtInCategory);
            if (!string.IsNullOrEmpty(omniClassNumber))
                _document.OwnerFamily.get_Parameter(BuiltInParameter.OMNICLASS_CODE).Set(omniClassNumber);
        }

        public void FlipSketchPlane(SketchPlane sketchPlane)
        {
            Plane plane = sketchPlane.GetPlane();
            // Rotates the sketch plane half a turn (π) about a line through its origin along its X
            // vector. Origin and X stay put while Y and the normal reverse: a plane facing +Z with
            // Y = +Y ends up facing −Z with Y = −Y.
            RotateElement(sketchPlane, NewLineBound(plane.Origin, plane.Origin.Add(plane.XVec)), Math.PI);
        }

        public void RotateElement(Element element, Line axis, double angle)
        {
            ElementTransformUtils.RotateElement(_document, element.Id, axis, angle);
        }

        public void PaintFace(ElementId elementId, Face face, ElementId materialId) { _document.Paint(elementId, face, materialId); }

        public CombinableElement CombineElements(CombinableElementArray combineElementArray) { return Create.CombineElements(combineElementArray); }

        public ICollection<ElementId> CopyElements(ICollection<ElementId> elements, Transform transform)
        {
            // Returns the ids of the new copies, each moved by the transform; the source elements
            // stay where they are.
            return ElementTransformUtils.CopyElements(_document, elements, transform);
        }

        /// <summary>The family's appearance is the asset of the material set on the family.</summary>
        public AssetWrapper GetFamilyAppearance()
        {
            // Follows the chain: the family's material parameter, then the Material, then its
            // AppearanceAssetElement, then its rendering asset. If the material or the asset
            // element cannot be found, the result is null rather than an exception.
            var material = GetElement<Material>(_document.OwnerFamily.get_Parameter(BuiltInParameter.MATERIAL_ID_PARAM).AsElementId());
            var appearance = material == null ? null : GetElement<AppearanceAssetElement>(material.AppearanceAssetId);
            return appearance == null ? null : new AssetWrapper(appearance.GetRenderingAsset());
        }

        public void SetFamilyAppearance(string name, AssetWrapper asset)
        {
            Material material = CreateAppearanceMaterial(name, asset);
            // Always makes a new material and a new appearance asset, through
            // CreateAppearanceMaterial, and points the family's material parameter at that
            // material.
            _document.OwnerFamily.get_Parameter(BuiltInParameter.MATERIAL_ID_PARAM).Set(material.Id);
        }

        public AssetWrapper CreateAsset(byte[] binaryStream, string referenceLabel)
        {
            return RevitAPIWrapper.DeSerializeAsset(binaryStream, referenceLabel);
        }

        public Material CreateAppearanceMaterial(string name, AssetWrapper asset)
        {
            var material = GetElement<Material>(Material.Create(_document, name));
            // The material and its appearance asset element both take the given name.
            material.AppearanceAssetId = AppearanceAssetElement.Create(_document, name, asset.Value).Id;
            return material;
        }

        public Material DuplicateMaterial(Material material, string appearanceName, AssetWrapper asset)
        {
            // The copy is named after the source material, a space, then appearanceName, so
            // "Steel" with "Brushed" gives "Steel Brushed". A new asset named appearanceName is
            // attached to the copy, and the source material keeps its own appearance.
            Material copy = material.Duplicate(material.Name + " " + appearanceName);
            copy.AppearanceAssetId = AppearanceAssetElement.Create(_document, appearanceName, asset.Value).Id;
            return copy;
        }

        public Dimension NewAlignment(View view, Reference reference1, Reference reference2) { return Create.NewAlignment(view, reference1, reference2); }
        public Arc NewArc(XYZ end0, XYZ end1, XYZ pointOnArc) { return Arc.Create(end0, end1, pointOnArc); }
        /// <summary>
        /// A full circle, from 0 to 2π radians, of the given radius about the plane's origin and in
        /// that plane.
        /// </summary>
        public Arc NewCircle(Plane plane, double radius) { return Arc.Create(plane, radius, 0, 2 * Math.PI); }
        public CombinableElementArray NewCombineElementArray() { return _creation.NewCombinableElementArray(); }
        public CurveArray NewCurveArray() { return _creation.NewCurveArray(); }
        public CurveArrArray NewCurveArrArray() { return _creation.NewCurveArrArray(); }

        /// <summary>A dimension between the two planes, along their normal, labelled with the parameter.</summary>
        public Dimension NewDimension(View view, ReferencePlane referencePlane1, ReferencePlane referencePlane2, FamilyParameter parameter)
        {
            ReferenceArray references = NewReferenceArray();
            references.Append(referencePlane1.GetReference());
            references.Append(referencePlane2.GetReference());
            // The dimension line starts at the first plane's bubble end and runs one internal unit
            // along that plane's normal, so it is perpendicular to the plane. The second plane
            // adds only its reference.
            Line line = NewLineBound(referencePlane1.BubbleEnd, referencePlane1.BubbleEnd.Add(referencePlane1.Normal));
            Dimension dimension = Create.NewDimension(view, line, references);
            // With a null parameter the dimension is left without a label.
            if (parameter != null)
                dimension.FamilyLabel = parameter;
            return dimension;
        }

        public Extrusion NewExtrusion(SketchPlane sketchPlane, CurveArrArray profile, double startOffset, double endOffset, bool isSolid)
        {
            // NewExtrusion is given endOffset as its depth. The start and end parameters are then
            // set to the two offsets, so start 2 and end 5 give a solid 3 units deep that runs
            // from 2 to 5 along the sketch plane's normal. After that, SetExtrusionOffsets is also
            // called with both values.
            Extrusion extrusion = Create.NewExtrusion(isSolid, profile, sketchPlane, endOffset);
            extrusion.get_Parameter(BuiltInParameter.EXTRUSION_START_PARAM).Set(startOffset);
            extrusion.get_Parameter(BuiltInParameter.EXTRUSION_END_PARAM).Set(endOffset);
            Create.SetExtrusionOffsets(extrusion, startOffset, endOffset);
            return extrusion;
        }

        public Form NewExtrusionForm(SketchPlane sketchPlane, ReferenceArray profile, XYZ extent, bool isSolid)
        {
            return Create.NewExtrusionForm(isSolid, profile, extent);
        }

        public FamilyParameter NewFamilyParameter(string parameterName, BuiltInParameterGroup parameterGroup, ParameterType parameterType, bool isInstance)
        {
            return _document.FamilyManager.AddParameter(parameterName, parameterGroup, parameterType, isInstance);
        }

        public ConnectorElement NewCableTrayConnector(Reference planarFace, Edge edge) { return Create.NewConnector("CableTray", ConnectorProfileType.Rectangular, planarFace, edge); }
        public ConnectorElement NewConduitConnector(Reference planarFace, Edge edge) { return Create.NewConnector("Conduit", ConnectorProfileType.Round, planarFace, edge); }

        public ConnectorElement NewDuctConnector(DuctSystemType ductSystemType, ConnectorProfileType profileShape, Reference planarFace, Edge edge)
        {
            // The connector name is the prefix followed by the enum value's name, so a
            // DuctSystemType of SupplyAir gives "Duct SupplyAir". Electrical and pipe connectors
            // build their names the same way.
            return Create.NewConnector("Duct " + ductSystemType, profileShape, planarFace, edge);
        }

        public ElectricalLoadClassification NewElectricalLoadClassification(string name) { return ElectricalLoadClassification.Create(_document, name); }

        public ConnectorElement NewElectricalConnector(ElectricalSystemType electricalSystemType, Reference planarFace, Edge edge)
        {
            // Electrical connectors get ConnectorProfileType.Invalid, while the other kinds use a
            // fixed profile: rectangular for cable tray, round for conduit and pipe, and the
            // caller's shape for duct.
            return Create.NewConnector("Electrical " + electricalSystemType, ConnectorProfileType.Invalid, planarFace, edge);
        }

        public ConnectorElement NewPipeConnector(PipeSystemType pipeSystemType, Reference planarFace, Edge edge)
        {
            return Create.NewConnector("Pipe " + pipeSystemType, ConnectorProfileType.Round, planarFace, edge);
        }

        public FilteredElementCollector NewFilteredElementCollector() { return new FilteredElementCollector(_document); }
        public Line NewLineBound(XYZ endpoint1, XYZ endpoint2) { return Line.CreateBound(endpoint1, endpoint2); }
        /// <summary>
        /// ComputeReferences makes the geometry read with these options carry References, which
        /// dimensions, alignments and connectors need. The options from NewGeometryOptions keep
        /// their default settings.
        /// </summary>
        public Options NewOptions() { return new Options { ComputeReferences = true }; }
        public Plane NewPlane(XYZ normal, XYZ origin) { return Plane.CreateByNormalAndOrigin(normal, origin); }
        public ReferenceArray NewReferenceArray() { return _creation.NewReferenceArray(); }
        public ModelCurve NewModelCurve(Curve geometryCurve, SketchPlane sketchPlane) { return Create.NewModelCurve(geometryCurve, sketchPlane); }

        public ModelCurve NewReferenceCurve(Curve geometryCurve, SketchPlane sketchPlane)
        {
            ModelCurve curve = Create.NewModelCurve(geometryCurve, sketchPlane);
            // The curve is made as an ordinary model curve and then turned into a reference line.
            curve.ChangeToReferenceLine();
            return curve;
        }

        public ReferencePoint NewReferencePoint(XYZ xyz) { return Create.NewReferencePoint(xyz); }
        public ReferencePlane NewReferencePlane(XYZ bubbleEnd, XYZ freeEnd, XYZ cutVec, View view) { return Create.NewReferencePlane(bubbleEnd, freeEnd, cutVec, view); }

        /// <summary>A plane through the three points, turned to face revitPlaneNormal.</summary>
        public ReferencePlane NewReferencePlaneByPoints(XYZ bubbleEnd, XYZ freeEnd, XYZ thirdPt, XYZ revitPlaneNormal, View view)
        {
            // The normal is (freeEnd − bubbleEnd) × (thirdPt − bubbleEnd). If it points away from
            // revitPlaneNormal (negative dot product), the bubble and free ends are swapped, which
            // reverses the cross product. Example: bubble (0,0,0), free (1,0,0), third (0,1,0)
            // give normal (0,0,1). Against revitPlaneNormal (0,0,−1) the dot product is −1, so the
            // plane is built from (1,0,0),(0,0,0),(0,1,0), whose normal is (0,0,−1). A
            // perpendicular normal, with a dot product of 0, keeps the given order.
            XYZ normal = freeEnd.Subtract(bubbleEnd).CrossProduct(thirdPt.Subtract(bubbleEnd));
            return normal.DotProduct(revitPlaneNormal) < 0
                ? Create.NewReferencePlane2(freeEnd, bubbleEnd, thirdPt, view)
                : Create.NewReferencePlane2(bubbleEnd, freeEnd, thirdPt, view);
        }

        public Revolution NewRevolution(SketchPlane sketchPlane, CurveArrArray profile, Line axis, double startAngle, double endAngle, bool isSolid)
        {
            return Create.NewRevolution(isSolid, profile, sketchPlane, axis, startAngle, endAngle);
        }

        public SketchPlane NewSketchPlane(Plane plane) { return SketchPlane.Create(_document, plane); }

        public SketchPlane NewSketchPlane(PlanarFace planarFace)
        {
            // The sketch plane passes through the face's Origin and is normal to its FaceNormal.
            return SketchPlane.Create(_document, Plane.CreateByNormalAndOrigin(planarFace.FaceNormal, planarFace.Origin));
        }

        public SketchPlane NewSketchPlane(ElementId referencePlaneId)
        {
            // If the id is not a ReferencePlane, GetElement returns null and GetPlane then throws
            // a NullReferenceException.
            return SketchPlane.Create(_document, GetElement<ReferencePlane>(referencePlaneId).GetPlane());
        }

        public Sweep NewSweep(ReferenceArray path, SweepProfile profile, int profileLocationCurveIndex, ProfilePlaneLocation profileLocation, bool isSolid)
        {
            return Create.NewSweep(isSolid, path, profile, profileLocationCurveIndex, profileLocation);
        }

        public Form NewSweepForm(ReferenceArray path, ReferenceArrayArray profile, bool isSolid) { return Create.NewSweptBlendForm(isSolid, path, profile); }
        /// <summary>
        /// The profile comes from the document's Application.Create, not from the creation
        /// application passed to the constructor.
        /// </summary>
        public SweepProfile NewSweepProfile(CurveArrArray curArrArr) { return _document.Application.Create.NewCurveLoopsProfile(curArrArr); }
        public Form NewLoft(ReferenceArrayArray profiles, bool isSolid) { return Create.NewLoftForm(isSolid, profiles); }
        public Transaction NewTransaction(string name) { return new Transaction(_document, name); }
        public Transform NewTransform() { return Transform.Identity; }
        public XYZ NewXYZ(double x, double y, double z) { return new XYZ(x, y, z); }
        public View3D CreateIsometric(ElementId viewFamilyTypeId) { return View3D.CreateIsometric(_document, viewFamilyTypeId); }
        public Options NewGeometryOptions() { return _creation.NewGeometryOptions(); }

        public void CommitTransaction(Transaction transaction, string errorMessage)
        {
            // Only a RolledBack result throws, carrying the caller's message; any other status
            // returns normally.
            if (transaction.Commit() == TransactionStatus.RolledBack)
                throw new TransactionFailException(errorMessage);
        }
    }

    /// <summary>Unit symbols of the host's standard (internal) units, for value strings.</summary>
    internal static class RevitUnitsUtils
    {
        /// <summary>
        /// Unit kinds not listed here give an empty string. Symbols of derived units are written in
        /// feet, kilograms and seconds, e.g. UT_Pressure gives "kg/ft-s²".
        /// </summary>
        public static string RevitSymbolForRevitStandardUnits(Component.Parameter.UnitsType units)
        {
            switch (units)
            {
                case Component.Parameter.UnitsType.UT_Length: return "ft";
                case Component.Parameter.UnitsType.UT_Area: return "ft²";
                case Component.Parameter.UnitsType.UT_Volume: return "ft³";
                case Component.Parameter.UnitsType.UT_Angle: return "rad";
                case Component.Parameter.UnitsType.UT_Mass: return "kg";
                case Component.Parameter.UnitsType.UT_Density: return "kg/ft³";
                case Component.Parameter.UnitsType.UT_Time: return "s";
                case Component.Parameter.UnitsType.UT_Velocity: return "ft/s";
                case Component.Parameter.UnitsType.UT_Force: return "kg-ft/s²";
                case Component.Parameter.UnitsType.UT_Pressure: return "kg/ft-s²";
                case Component.Parameter.UnitsType.UT_Temperature: return "K";
                case Component.Parameter.UnitsType.UT_Energy: return "kg-ft²/s²";
                case Component.Parameter.UnitsType.UT_Power: return "kg-ft²/s³";
                case Component.Parameter.UnitsType.UT_ElectricalCurrent: return "A";
                case Component.Parameter.UnitsType.UT_ElectricalVoltage: return "V";
                case Component.Parameter.UnitsType.UT_Frequency: return "Hz";
                default: return "";
            }
        }
    }
}
