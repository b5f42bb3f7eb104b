// Stand-in for the BIM host's API: documents holding the elements the calls make (forms, sketches,
// reference planes, connectors, materials, views), parameters and the family manager.
using System;
using System.Collections.Generic;
using System.Linq;

namespace Autodesk.Revit.DB
{
    public class ElementId : IEquatable<ElementId>
    {
        public static readonly ElementId InvalidElementId = new ElementId(-1);
        public ElementId(int id) { IntegerValue = id; }
        /// <summary>
        /// The id here is -2000000 minus the stub enum's ordinal, so OST_GenericModel gives
        /// -2000000. In Revit a category's id equals that category's own negative enum value.
        /// </summary>
        public ElementId(BuiltInCategory category) { IntegerValue = -2000000 - (int)category; }
        public int IntegerValue { get; }
        public bool Equals(ElementId other) { return !ReferenceEquals(other, null) && other.IntegerValue == IntegerValue; }
        public override bool Equals(object obj) { return Equals(obj as ElementId); }
        public override int GetHashCode() { return IntegerValue; }
        public static bool operator ==(ElementId a, ElementId b) { return ReferenceEquals(a, null) ? ReferenceEquals(b, null) : a.Equals(b); }
        public static bool operator !=(ElementId a, ElementId b) { return !(a == b); }
        public override string ToString() { return IntegerValue.ToString(); }
    }

    public class Element : APIObject
    {
        internal Dictionary<BuiltInParameter, Parameter> parameters = new Dictionary<BuiltInParameter, Parameter>();

        /// <summary>A copy of the element with copies of its parameters, not yet in a document.</summary>
        internal Element Copy()
        {
            var copy = (Element)MemberwiseClone();
            copy.parameters = parameters.ToDictionary(p => p.Key, p => p.Value.CopyFor(copy));
            return copy;
        }
        public ElementId Id { get; internal set; } = ElementId.InvalidElementId;
        public Document Document { get; internal set; }
        public virtual string Name { get; set; } = "";

        /// <summary>The element's built-in parameter, made on first use.</summary>
        public Parameter get_Parameter(BuiltInParameter id)
        {
            Parameter p;
            // The stub makes any parameter the element lacks on first call, so this never gives
            // null. Revit returns null for a built-in parameter the element does not have.
            if (!parameters.TryGetValue(id, out p)) parameters[id] = p = new Parameter(this, id.ToString());
            return p;
        }

        public virtual GeometryElement get_Geometry(Options options) { return new GeometryElement(); }

        /// <summary>One line of the document listing that SaveAs and Export write.</summary>
        internal virtual string Describe()
        {
            string ps = string.Join(", ", parameters.Values.Where(p => p.HasValue).Select(p => p.Definition.Name + "=" + p.AsValueString()));
            return GetType().Name + " " + Id + (Name != "" ? " \"" + Name + "\"" : "") + (ps != "" ? " [" + ps + "]" : "");
        }
    }

    public class Category : APIObject
    {
        /// <summary>
        /// A new Category is made on every call and the document is ignored, where Revit gives the
        /// document's own category.
        /// </summary>
        public static Category GetCategory(Document document, BuiltInCategory category) { return new Category { BuiltInCategory = category }; }
        public BuiltInCategory BuiltInCategory { get; internal set; }
        /// <summary>
        /// This gives the enum member's name, while Revit gives the category's display name.
        /// </summary>
        public string Name { get { return BuiltInCategory.ToString(); } }
    }

    public class Definition : APIObject
    {
        public string Name { get; internal set; }
        public ParameterType ParameterType { get; internal set; }
    }

    public class Parameter : APIObject
    {
        object value;
        internal Parameter(Element element, string name) { Element = element; Definition = new Definition { Name = name }; }
        public Element Element { get; }
        public Definition Definition { get; }
        public FamilyParameter AssociatedFamilyParameter { get; internal set; }
        internal Parameter CopyFor(Element element) { return new Parameter(element, Definition.Name) { value = value, AssociatedFamilyParameter = AssociatedFamilyParameter }; }
        internal bool HasValue { get { return value != null || AssociatedFamilyParameter != null; } }
        public StorageType StorageType
        {
            // Storage type follows whichever value was last stored, and is None before any; in
            // Revit it is fixed by the parameter's definition.
            get { return value is int ? StorageType.Integer : value is double ? StorageType.Double : value is ElementId ? StorageType.ElementId : value is string ? StorageType.String : StorageType.None; }
        }
        /// <summary>
        /// Each Set and SetValueString here stores the value as given and returns true. Revit
        /// checks the storage type and read-only state, and SetValueString there parses the text by
        /// units instead of keeping it, so after it this stub reports String storage.
        /// </summary>
        public bool Set(int v) { value = v; return true; }
        public bool Set(double v) { value = v; return true; }
        public bool Set(string v) { value = v; return true; }
        public bool Set(ElementId v) { value = v; return true; }
        public bool SetValueString(string v) { value = v; return true; }
        public string AsString() { return value as string; }
        public ElementId AsElementId() { return value as ElementId ?? ElementId.InvalidElementId; }
        /// <summary>
        /// The value is printed with invariant culture and no units, and an associated parameter
        /// shows as its family parameter's name in angle brackets; Revit formats the value with the
        /// document's units.
        /// </summary>
        public string AsValueString() { return AssociatedFamilyParameter != null ? "<" + AssociatedFamilyParameter.Definition.Name + ">" : Convert.ToString(value, System.Globalization.CultureInfo.InvariantCulture); }
    }

    public class FamilyParameter : APIObject
    {
        public Definition Definition { get; internal set; }
        public ElementId Id { get; internal set; }
        public bool IsInstance { get; internal set; }
        public BuiltInParameterGroup Group { get; internal set; }
        public StorageType StorageType { get; internal set; }
        public string Formula { get; internal set; }
        public List<Parameter> AssociatedParameters { get; } = new List<Parameter>();
    }

    public class FamilyType : APIObject
    {
        internal readonly Dictionary<FamilyParameter, object> values = new Dictionary<FamilyParameter, object>();
        public string Name { get; internal set; }
    }

    /// <summary>The family's parameters, types and their values and formulas.</summary>
    public class FamilyManager : APIObject
    {
        internal readonly List<FamilyParameter> parameters = new List<FamilyParameter>();
        internal readonly List<FamilyType> types = new List<FamilyType>();
        int nextId = 1;
        public FamilyType CurrentType { get; private set; }
        public IList<FamilyParameter> Parameters { get { return parameters; } }
        public IEnumerable<FamilyType> Types { get { return types; } }

        public FamilyType NewType(string typeName)
        {
            if (string.IsNullOrEmpty(typeName) || types.Any(t => t.Name == typeName)) throw new Exceptions.ArgumentException("The type name is empty or taken.");
            types.Add(CurrentType = new FamilyType { Name = typeName });
            return CurrentType;
        }

        public FamilyParameter AddParameter(string name, BuiltInParameterGroup group, ParameterType type, bool isInstance)
        {
            if (string.IsNullOrEmpty(name) || get_Parameter(name) != null) throw new Exceptions.ArgumentException("The parameter name is empty or taken: " + name);
            var storage = type == ParameterType.Text ? StorageType.String : type == ParameterType.Integer || type == ParameterType.YesNo ? StorageType.Integer : StorageType.Double;
            var p = new FamilyParameter { Definition = new Definition { Name = name, ParameterType = type }, Id = new ElementId(-(nextId++)), IsInstance = isInstance, Group = group, StorageType = storage };
            parameters.Add(p);
            return p;
        }

        public FamilyParameter get_Parameter(string name) { return parameters.FirstOrDefault(p => p.Definition.Name == name); }
        public FamilyParameter get_Parameter(BuiltInParameter id) { return get_Parameter(id.ToString()); }

        void SetValue(FamilyParameter p, object v)
        {
            if (CurrentType == null) throw new Exceptions.InvalidOperationException("The family has no current type.");
            CurrentType.values[p] = v;
        }

        /// <summary>
        /// Values are kept under the current type without checking them against the parameter's
        /// storage type, which Revit checks.
        /// </summary>
        public void Set(FamilyParameter p, int v) { SetValue(p, v); }
        public void Set(FamilyParameter p, double v) { SetValue(p, v); }
        public void Set(FamilyParameter p, string v) { SetValue(p, v); }
        public void Set(FamilyParameter p, ElementId v) { SetValue(p, v); }
        public void SetValueString(FamilyParameter p, string v) { SetValue(p, v); }
        /// <summary>
        /// The formula is stored as given; Revit parses it and throws on a formula it cannot use.
        /// </summary>
        public void SetFormula(FamilyParameter p, string formula) { p.Formula = formula; }

        public void AssociateElementParameterToFamilyParameter(Parameter elementParameter, FamilyParameter familyParameter)
        {
            elementParameter.AssociatedFamilyParameter = familyParameter;
            if (familyParameter != null) familyParameter.AssociatedParameters.Add(elementParameter);
        }

        internal IEnumerable<string> Describe()
        {
            foreach (FamilyType t in types) yield return "FamilyType \"" + t.Name + "\"";
            foreach (FamilyParameter p in parameters)
            {
                object v = null;
                if (CurrentType != null) CurrentType.values.TryGetValue(p, out v);
                yield return "FamilyParameter \"" + p.Definition.Name + "\" " + p.Definition.ParameterType + (p.IsInstance ? " instance" : " type")
                    + (v != null ? " = " + Convert.ToString(v, System.Globalization.CultureInfo.InvariantCulture) : "") + (p.Formula != null ? " formula " + p.Formula : "");
            }
        }
    }

    public class Family : Element
    {
        internal readonly List<ElementId> symbols = new List<ElementId>();
        internal List<string> contents = new List<string>();
        public Category FamilyCategory { get; set; }
        internal override string Describe() { return string.Join(Environment.NewLine + "  ", new[] { base.Describe() }.Concat(contents)); }
        public ISet<ElementId> GetFamilySymbolIds() { return new HashSet<ElementId>(symbols); }
    }

    public class FamilySymbol : Element
    {
        public Family Family { get; internal set; }
        public bool IsActive { get; private set; }
        public void Activate() { IsActive = true; }
    }

    public class FamilyInstance : Element
    {
        public FamilySymbol Symbol { get; internal set; }
        public XYZ Location { get; internal set; }
        internal override string Describe() { return base.Describe() + " of \"" + Symbol.Family.Name + "\" type \"" + Symbol.Name + "\" at " + Location; }
    }

    public class ReferencePlane : Element
    {
        public XYZ BubbleEnd { get; internal set; }
        public XYZ FreeEnd { get; internal set; }
        public XYZ Normal { get; internal set; }
        public Plane GetPlane() { return Plane.CreateByNormalAndOrigin(Normal, BubbleEnd); }
        public Reference GetReference() { return new Reference(this); }
        internal override string Describe() { return base.Describe() + " at " + BubbleEnd + " normal " + Normal; }
    }

    public class ReferencePoint : Element
    {
        public XYZ Position { get; set; }
    }

    public class SketchPlane : Element
    {
        internal Plane plane;
        public Plane GetPlane() { return plane; }
        public static SketchPlane Create(Document document, Plane plane) { return document.Add(new SketchPlane { plane = plane }); }
        internal override string Describe() { return base.Describe() + " at " + plane.Origin + " normal " + plane.Normal; }
    }

    public class Sketch : Element
    {
        public CurveArrArray Profile { get; internal set; }
        public SketchPlane SketchPlane { get; internal set; }
    }

    public class Path3d : Element
    {
        public CurveArrArray AllCurveLoops { get; internal set; }
    }

    public class SweepProfile : APIObject
    {
        public CurveArrArray Curves { get; internal set; }
    }

    public class CurveElement : Element
    {
        public Curve GeometryCurve { get; internal set; }
        public SketchPlane SketchPlane { get; internal set; }
        internal override string Describe() { return base.Describe() + " from " + GeometryCurve.GetEndPoint(0) + " to " + GeometryCurve.GetEndPoint(1); }
    }

    public class ModelCurve : CurveElement
    {
        public bool IsReferenceLine { get; private set; }
        public void ChangeToReferenceLine() { IsReferenceLine = true; }
    }

    public class Dimension : Element
    {
        public View View { get; internal set; }
        public ReferenceArray References { get; internal set; }
        public FamilyParameter FamilyLabel { get; set; }
        public bool IsLocked { get; set; }
        internal override string Describe() { return base.Describe() + " between " + string.Join(", ", References.Select(r => r?.ElementId)) + (FamilyLabel != null ? " label " + FamilyLabel.Definition.Name : ""); }
    }

    /// <summary>An element that holds a solid; its faces and edges are built from the form's profile.</summary>
    public class CombinableElement : Element
    {
        internal Solid solid = new Solid();
        public bool IsSolid { get; internal set; } = true;
        public bool Visible { get; set; } = true;
        public override GeometryElement get_Geometry(Options options) { var g = new GeometryElement(); g.objects.Add(solid); return g; }
        internal override string Describe() { return base.Describe() + (IsSolid ? " solid" : " void") + (Visible ? "" : " hidden") + " faces " + solid.Faces.Size; }
    }

    public class GeometryCombination : CombinableElement
    {
        public CombinableElementArray AllMembers { get; internal set; }
        internal override string Describe() { return base.Describe() + " of " + string.Join(", ", AllMembers.Select(m => m.Id)); }
    }

    public class GenericForm : CombinableElement { }

    public class Extrusion : GenericForm
    {
        public Sketch Sketch { get; internal set; }
        public double StartOffset { get; set; }
        public double EndOffset { get; set; }
    }

    public class Revolution : GenericForm
    {
        public Sketch Sketch { get; internal set; }
        public ModelCurve Axis { get; internal set; }
    }

    public class Sweep : GenericForm
    {
        public Sketch ProfileSketch { get; internal set; }
        public Path3d Path3d { get; internal set; }
    }

    public class Form : GenericForm { }

    public class ImportInstance : Element
    {
        public string FilePath { get; internal set; }
        public Transform Transform { get; internal set; } = Transform.Identity;
        internal override string Describe() { return base.Describe() + " imported from \"" + FilePath + "\" at " + Transform.Origin; }
    }

    public class ConnectorElement : Element
    {
        public Transform CoordinateSystem { get; internal set; }
        public Reference FaceReference { get; internal set; }
        public ConnectorProfileType Shape { get; internal set; }
        public string Domain { get; internal set; }
        public ConnectorElement LinkedConnector { get; private set; }
        public XYZ Origin { get { return CoordinateSystem.Origin; } }
        public XYZ Direction { get { return CoordinateSystem.BasisZ; } }
        public void FlipDirection() { CoordinateSystem.BasisZ = CoordinateSystem.BasisZ.Negate(); CoordinateSystem.BasisX = CoordinateSystem.BasisX.Negate(); }
        public void SetLinkedConnectorElement(ConnectorElement other) { LinkedConnector = other; }
        internal override string Describe() { return base.Describe() + " " + Domain + " " + Shape + " at " + Origin + " direction " + Direction + (LinkedConnector != null ? " linked to " + LinkedConnector.Id : ""); }
    }

    public class Material : Element
    {
        public ElementId AppearanceAssetId { get; set; } = ElementId.InvalidElementId;
        public ElementId StructuralAssetId { get; set; } = ElementId.InvalidElementId;
        public ElementId ThermalAssetId { get; set; } = ElementId.InvalidElementId;
        public static ElementId Create(Document document, string name)
        {
            if (new FilteredElementCollector(document).OfClass(typeof(Material)).Any(m => m.Name == name)) throw new Exceptions.ArgumentException("The material name is taken: " + name);
            return document.Add(new Material { Name = name }).Id;
        }
        /// <summary>
        /// The duplicate is a new material with only the name, its asset ids left invalid; Revit's
        /// Duplicate copies the source material's properties.
        /// </summary>
        public Material Duplicate(string name) { return Document.GetElement(Create(Document, name)) as Material; }
        internal override string Describe() { return base.Describe() + " appearance " + AppearanceAssetId; }
    }

    public class AppearanceAssetElement : Element
    {
        internal Visual.Asset asset;
        public Visual.Asset GetRenderingAsset() { return asset; }
        public static AppearanceAssetElement Create(Document document, string name, Visual.Asset asset) { return document.Add(new AppearanceAssetElement { Name = name, asset = asset }); }
        internal override string Describe() { return base.Describe() + " asset \"" + asset?.Name + "\""; }
    }

    public class View : Element
    {
        internal readonly HashSet<ElementId> hidden = new HashSet<ElementId>();
        public ViewType ViewType { get; internal set; }
        public XYZ ViewDirection { get; internal set; }
        /// <summary>
        /// Printing and display style changes are allowed for every view here, while in Revit they
        /// depend on the view.
        /// </summary>
        public bool CanBePrinted { get { return true; } }
        public DisplayStyle DisplayStyle { get; set; } = DisplayStyle.HLR;
        public bool CanModifyDisplayStyle() { return true; }
        public void HideElements(ICollection<ElementId> ids) { foreach (ElementId id in ids) hidden.Add(id); }
        public bool IsElementHidden(ElementId id) { return hidden.Contains(id); }
    }

    public class View3D : View
    {
        public static View3D CreateIsometric(Document document, ElementId viewFamilyTypeId)
        {
            // The view family type id is ignored and the view always looks along (-1, 1, -1),
            // normalized; Revit uses the given type.
            return document.Add(new View3D { Name = "3D View " + document.elements.Count, ViewType = ViewType.ThreeD, ViewDirection = new XYZ(-1, 1, -1).Normalize() });
        }
    }

    public class ViewSection : View
    {
        public static ViewSection CreateSection(Document document, ElementId viewFamilyTypeId, BoundingBoxXYZ sectionBox)
        {
            // The view family type and the box's extents are ignored; only the box's Z basis,
            // negated, sets the view direction.
            return document.Add(new ViewSection { Name = "Section " + document.elements.Count, ViewType = ViewType.Section, ViewDirection = sectionBox.Transform.BasisZ.Negate() });
        }
    }

    public class ViewPlan : View { }

    public class ViewFamilyType : Element
    {
        public ViewFamily ViewFamily { get; internal set; }
    }

    public class FilteredElementCollector : IEnumerable<Element>
    {
        IEnumerable<Element> elements;
        /// <summary>
        /// Revit throws when a collector with no filter applied is iterated; this stub lists every
        /// element.
        /// </summary>
        public FilteredElementCollector(Document document) { elements = document.elements.ToList(); }
        public FilteredElementCollector(Document document, ElementId viewId)
        {
            // An id that is not a view adds no hiding filter here, where Revit throws for such an
            // id. With a view, only views, view family types and elements passed to HideElements
            // are dropped, not elements the view would otherwise not show.
            var view = document.GetElement(viewId) as View;
            elements = document.elements.Where(e => !(e is View) && !(e is ViewFamilyType) && (view == null || !view.IsElementHidden(e.Id))).ToList();
        }
        public FilteredElementCollector OfClass(Type type) { elements = elements.Where(type.IsInstanceOfType).ToList(); return this; }
        public IList<Element> ToElements() { return elements.ToList(); }
        public IEnumerator<Element> GetEnumerator() { return elements.GetEnumerator(); }
        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator() { return GetEnumerator(); }
    }

    public static class ElementTransformUtils
    {
        /// <summary>Copies the elements (with their solids moved) and returns the new ids.</summary>
        public static ICollection<ElementId> CopyElements(Document document, ICollection<ElementId> ids, Transform transform)
        {
            var copies = new List<ElementId>();
            foreach (ElementId id in ids)
            {
                var source = document.GetElement(id);
                var copy = source.Copy();
                var form = copy as CombinableElement;
                if (form != null) form.solid = Shapes.Transformed(form.solid, transform, copy);
                var import = copy as ImportInstance;
                if (import != null) import.Transform = transform.Multiply(import.Transform);
                copies.Add(document.Add(copy).Id);
            }
            return copies;
        }

        public static ICollection<ElementId> CopyElements(Document source, ICollection<ElementId> ids, Document destination, Transform transform, CopyPasteOptions options)
        {
            // Revit can copy elements between documents; this stub throws unless both documents
            // are the same.
            if (source != destination) throw new Exceptions.ArgumentException("Copies between documents are not supported.");
            return CopyElements(source, ids, transform);
        }

        /// <summary>Turns a form's solid, a connector's coordinate system or a sketch plane about the axis.</summary>
        public static void RotateElement(Document document, ElementId id, Line axis, double angle)
        {
            XYZ u = axis.Direction, o = axis.Origin;
            Func<XYZ, XYZ> rot = v => v * Math.Cos(angle) + u.CrossProduct(v) * Math.Sin(angle) + u * (u.DotProduct(v) * (1 - Math.Cos(angle)));
            var t = new Transform { BasisX = rot(XYZ.BasisX), BasisY = rot(XYZ.BasisY), BasisZ = rot(XYZ.BasisZ) };
            t.Origin = o - t.OfVector(o);
            var element = document.GetElement(id);
            // Only forms, connectors and sketch planes turn here and any other element throws,
            // while Revit rotates any element that can be rotated.
            var form = element as CombinableElement; var connector = element as ConnectorElement; var sketchPlane = element as SketchPlane;
            if (form != null) form.solid = Shapes.Transformed(form.solid, t, form);
            else if (connector != null) connector.CoordinateSystem = t.Multiply(connector.CoordinateSystem);
            else if (sketchPlane != null) sketchPlane.plane = Plane.CreateByNormalAndOrigin(t.OfVector(sketchPlane.plane.Normal), t.OfPoint(sketchPlane.plane.Origin));
            else throw new Exceptions.ArgumentException("The element cannot be rotated.");
        }
    }

    public class CopyPasteOptions : APIObject { }
    public class SaveAsOptions : APIObject { public ElementId PreviewViewId { get; set; } = ElementId.InvalidElementId; }
    public class DWGImportOptions : APIObject { public bool AutoCorrectAlmostVHLines { get; set; } public ElementId ReferencePoint { get; set; } }
    public class IFCExportOptions : APIObject { public IFCVersion FileVersion { get; set; } }

    public class ClientApplicationId : APIObject
    {
        public ClientApplicationId(Guid guid, string name, string vendor) { Guid = guid; Name = name; Vendor = vendor; }
        public Guid Guid { get; }
        public string Name { get; }
        public string Vendor { get; }
        public string Version { get; private set; }
        public void SetClientApplicationVer(string version) { Version = version; }
    }
}

namespace Autodesk.Revit.DB.Electrical
{
    public class ElectricalLoadClassification : Element
    {
        public static ElectricalLoadClassification Create(Document document, string name) { return document.Add(new ElectricalLoadClassification { Name = name }); }
    }
}

namespace Autodesk.Revit.DB.Visual
{
    /// <summary>An appearance asset: the label and the bytes it was read from.</summary>
    public class Asset : APIObject
    {
        public string Name { get; internal set; }
        public byte[] Data { get; internal set; }
    }

    public static class AssetInternalUtils
    {
        /// <summary>Reads an asset from its serialized bytes; null when there are none.</summary>
        public static Asset DeSerializeAsset(byte[] binaryStream, string referenceLabel)
        {
            return binaryStream == null || binaryStream.Length == 0 ? null : new Asset { Name = referenceLabel, Data = binaryStream };
        }
    }
}

namespace Autodesk.Revit.DB.ExtensibleStorage { public class Schema { } }
namespace Autodesk.Revit.UI { public class UIApplication { } }
