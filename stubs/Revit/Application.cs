// Stand-in for the BIM host's API: the product and its application, documents, transactions,
// failures, exceptions and the creation factories. Product.Init is the host's authorization gate:
// this stand-in always refuses it.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Autodesk.Revit.DB;

namespace Autodesk.Revit
{
    public class Product : IDisposable
    {
        Product() { }
        public static Product GetInstalledProduct() { return new Product(); }
        public ApplicationServices.LanguageType PreferredLanguage { get; private set; }
        public bool IFCEnabled { get; private set; }
        public ApplicationServices.Application Application { get; private set; }
        public void SetPreferredLanguage(ApplicationServices.LanguageType language) { PreferredLanguage = language; }
        public void EnableIFC(bool enable) { IFCEnabled = enable; }

        /// <summary>The authorization gate of the UI-less host: this stand-in refuses every caller.</summary>
        public void Init(ClientApplicationId id, string authorization)
        {
            throw new Exceptions.InvalidOperationException("The host refuses to start: client " + id.Name + " is not authorized.");
        }

        public void Exit() { Application = null; }
        public void Dispose() { }
    }
}

namespace Autodesk.Revit.ApplicationServices
{
    public class Application : IDisposable
    {
        internal static readonly List<IFailuresProcessor> processors = new List<IFailuresProcessor>();

        /// <summary>Made by the host after Init; tests build it directly to work behind the gate.</summary>
        public Application(string familyTemplatePath) { FamilyTemplatePath = familyTemplatePath; }
        public Creation.Application Create { get; } = new Creation.Application();
        public string FamilyTemplatePath { get; }
        /// <summary>
        /// Always "2020" in this stub, whatever is installed; Revit reports the version of the
        /// running product.
        /// </summary>
        public string VersionNumber { get { return "2020"; } }
        public static void RegisterFailuresProcessor(IFailuresProcessor processor) { processors.Add(processor); }

        /// <summary>The stand-in's templates are its own: the document starts with the template's planes and views.</summary>
        public Document NewFamilyDocument(string templateFileName) { return new Document(this, true, templateFileName); }
        public Document NewProjectDocument(string templateFileName) { return new Document(this, false, templateFileName); }

        /// <summary>Opens a building-component file as a family document holding one form per listed element.</summary>
        public Document OpenBuildingComponentDocument(string fileName)
        {
            if (!File.Exists(fileName)) throw new Exceptions.FileNotFoundException("The file is missing: " + fileName);
            var doc = new Document(this, true, fileName) { Title = Path.GetFileNameWithoutExtension(fileName) };
            doc.Add(new ImportInstance { Name = Path.GetFileName(fileName), FilePath = fileName });
            return doc;
        }

        public void Dispose() { }
    }
}

namespace Autodesk.Revit.Creation
{
    public class Application
    {
        public CurveArray NewCurveArray() { return new CurveArray(); }
        public CurveArrArray NewCurveArrArray() { return new CurveArrArray(); }
        public ReferenceArray NewReferenceArray() { return new ReferenceArray(); }
        public CombinableElementArray NewCombinableElementArray() { return new CombinableElementArray(); }
        public Options NewGeometryOptions() { return new Options(); }
        public XYZ NewXYZ(double x, double y, double z) { return new XYZ(x, y, z); }
        public SweepProfile NewCurveLoopsProfile(CurveArrArray curves) { return new SweepProfile { Curves = curves }; }
    }

    /// <summary>Places family instances in a project document.</summary>
    public class Document
    {
        readonly DB.Document doc;
        internal Document(DB.Document doc) { this.doc = doc; }
        public FamilyInstance NewFamilyInstance(XYZ location, FamilySymbol symbol, DB.Structure.StructuralType type)
        {
            return doc.Add(new FamilyInstance { Symbol = symbol, Location = location, Name = symbol.Name });
        }
    }
}

namespace Autodesk.Revit.DB
{
    /// <summary>A family or project document: the elements the calls made, written out by SaveAs and Export.</summary>
    public class Document : APIObject
    {
        internal readonly List<Element> elements = new List<Element>();
        int nextId = 1;

        internal Document(ApplicationServices.Application application, bool family, string template)
        {
            Application = application;
            IsFamilyDocument = family;
            Template = template;
            Title = family ? "Family1" : "Project1";
            Create = new Creation.Document(this);
            if (family)
            {
                FamilyManager = new FamilyManager();
                OwnerFamily = Add(new Family { Name = Title, FamilyCategory = new Category { BuiltInCategory = BuiltInCategory.OST_GenericModel } });
                Add(new ReferencePlane { Name = "Center (Left/Right)", BubbleEnd = XYZ.Zero, FreeEnd = XYZ.BasisY, Normal = XYZ.BasisX });
                Add(new ReferencePlane { Name = "Center (Front/Back)", BubbleEnd = XYZ.Zero, FreeEnd = XYZ.BasisX, Normal = XYZ.BasisY });
                Add(new ReferencePlane { Name = "Ref. Level", BubbleEnd = XYZ.Zero, FreeEnd = XYZ.BasisX, Normal = XYZ.BasisZ });
                Add(new ViewPlan { Name = "Ref. Level", ViewType = ViewType.FloorPlan, ViewDirection = XYZ.BasisZ });
                Add(new View { Name = "Front", ViewType = ViewType.Elevation, ViewDirection = XYZ.BasisY.Negate() });
                Add(new View { Name = "Right", ViewType = ViewType.Elevation, ViewDirection = XYZ.BasisX });
                Add(new ViewFamilyType { Name = "Section", ViewFamily = ViewFamily.Section });
            }
            Add(new ViewFamilyType { Name = "3D View", ViewFamily = ViewFamily.ThreeDimensional });
            Add(new View3D { Name = "View 1", ViewType = ViewType.ThreeD, ViewDirection = new XYZ(-1, 1, -1).Normalize() });
        }

        public ApplicationServices.Application Application { get; }
        public string Template { get; }
        public string Title { get; internal set; }
        public string PathName { get; private set; } = "";
        public bool IsFamilyDocument { get; }
        public bool IsClosed { get; private set; }
        public FamilyManager FamilyManager { get; }
        public Family OwnerFamily { get; }
        public Creation.Document Create { get; }
        public Creation.FamilyItemFactory FamilyCreate { get { return new Creation.FamilyItemFactory(this); } }
        internal ElementId FamilyAppearanceId { get; set; } = ElementId.InvalidElementId;

        internal T Add<T>(T element) where T : Element
        {
            element.Id = new ElementId(nextId++);
            element.Document = this;
            elements.Add(element);
            return element;
        }

        public Element GetElement(ElementId id) { return elements.FirstOrDefault(e => e.Id == id); }
        public Element GetElement(Reference reference) { return GetElement(reference.ElementId); }

        /// <summary>
        /// Only the given id is removed and returned, and no open transaction is needed; Revit also
        /// deletes and reports the elements that depend on it, and throws when the model is changed
        /// outside a transaction.
        /// </summary>
        public ICollection<ElementId> Delete(ElementId id)
        {
            var element = GetElement(id);
            if (element == null) throw new Exceptions.ArgumentException("The element is not in the document.");
            elements.Remove(element);
            return new List<ElementId> { id };
        }

        public void Paint(ElementId elementId, Face face, ElementId materialId) { face.MaterialElementId = materialId; }

        /// <summary>Writes the document as a listing of what it holds.</summary>
        public void SaveAs(string path) { SaveAs(path, new SaveAsOptions()); }

        /// <summary>
        /// Any existing file is replaced and the overwrite setting of the options is not read,
        /// whereas Revit throws when the file exists unless the options allow overwriting; what is
        /// written here is a text listing, not a Revit file.
        /// </summary>
        public void SaveAs(string path, SaveAsOptions options)
        {
            Write(path, "preview " + options.PreviewViewId);
            PathName = path;
            Title = Path.GetFileNameWithoutExtension(path);
        }

        void Write(string path, string header)
        {
            if (IsClosed) throw new Exceptions.InvalidOperationException("The document is closed.");
            File.WriteAllLines(path, new[] { (IsFamilyDocument ? "family document" : "project document") + " \"" + Title + "\" from template \"" + Path.GetFileName(Template) + "\", " + header }.Concat(Contents()));
        }

        internal IEnumerable<string> Contents()
        {
            var lines = new List<string>();
            if (OwnerFamily != null) lines.Add("category " + OwnerFamily.FamilyCategory.Name + (OwnerFamily.get_Parameter(BuiltInParameter.OMNICLASS_CODE).HasValue ? " omniclass " + OwnerFamily.get_Parameter(BuiltInParameter.OMNICLASS_CODE).AsString() : ""));
            if (FamilyManager != null) lines.AddRange(FamilyManager.Describe());
            lines.AddRange(elements.Where(e => !(e is View || e is ViewFamilyType || e == OwnerFamily)).Select(e => e.Describe()));
            return lines;
        }

        /// <summary>
        /// saveModified is ignored and nothing is written; Revit saves a modified document first
        /// when it is true.
        /// </summary>
        public bool Close(bool saveModified) { IsClosed = true; return true; }

        /// <summary>Loads this family document into the target: the family and one symbol a family type.</summary>
        public Family LoadFamily(Document targetDocument)
        {
            if (!IsFamilyDocument) throw new Exceptions.ArgumentException("Not a family document.");
            var family = targetDocument.Add(new Family { Name = Title, FamilyCategory = OwnerFamily.FamilyCategory, contents = Contents().ToList() });
            foreach (string name in FamilyManager.types.Select(t => t.Name).DefaultIfEmpty(Title))
                family.symbols.Add(targetDocument.Add(new FamilySymbol { Name = name, Family = family }).Id);
            return family;
        }

        /// <summary>
        /// Writes the same text listing as SaveAs under an .ifc name instead of IFC data, and reads
        /// no option but FileVersion.
        /// </summary>
        public bool Export(string folder, string name, IFCExportOptions options)
        {
            Write(Path.Combine(folder, name.EndsWith(".ifc", StringComparison.OrdinalIgnoreCase) ? name : name + ".ifc"), "IFC " + options.FileVersion);
            return true;
        }

        /// <summary>Imports a CAD file as one element that names the file.</summary>
        public bool Import(string file, DWGImportOptions options, View view, out ElementId elementId)
        {
            if (!File.Exists(file)) throw new Exceptions.FileNotFoundException("The file is missing: " + file);
            elementId = Add(new ImportInstance { Name = Path.GetFileName(file), FilePath = file }).Id;
            return true;
        }
    }

    public class Transaction : APIObject
    {
        readonly Document document;
        string name;
        public Transaction(Document document) : this(document, "") { }
        public Transaction(Document document, string name) { this.document = document; this.name = name; }
        public TransactionStatus Status { get; private set; }
        public string GetName() { return name; }
        public TransactionStatus Start() { return Status = TransactionStatus.Started; }
        public TransactionStatus Start(string value) { name = value; return Start(); }
        /// <summary>
        /// Committing a transaction that was never started gives RolledBack here, where Revit
        /// throws an InvalidOperationException.
        /// </summary>
        public TransactionStatus Commit() { return Status = Status == TransactionStatus.Started ? TransactionStatus.Committed : TransactionStatus.RolledBack; }
        /// <summary>
        /// There is no check here that the transaction was started, unlike Revit, which throws.
        /// </summary>
        public TransactionStatus RollBack() { return Status = TransactionStatus.RolledBack; }
    }

    public interface IFailuresProcessor
    {
        void Dismiss(Document document);
        FailureProcessingResult ProcessFailures(FailuresAccessor data);
    }

    public class FailureMessageAccessor
    {
        public FailureSeverity Severity { get; set; }
        public string Description { get; set; }
        public ICollection<ElementId> FailingElementIds { get; set; } = new List<ElementId>();
        public FailureSeverity GetSeverity() { return Severity; }
        public string GetDescriptionText() { return Description; }
        public ICollection<ElementId> GetFailingElementIds() { return FailingElementIds; }
    }

    public class FailuresAccessor
    {
        public List<FailureMessageAccessor> Messages { get; } = new List<FailureMessageAccessor>();
        public IList<FailureMessageAccessor> GetFailureMessages() { return Messages; }
        public FailureSeverity GetSeverity() { return Messages.Select(m => m.Severity).DefaultIfEmpty().Max(); }
        public void DeleteAllWarnings() { Messages.RemoveAll(m => m.Severity == FailureSeverity.Warning); }
        /// <summary>
        /// Always an empty list in this stub.
        /// </summary>
        public IList<int> GetAttemptedResolutionTypes(FailureMessageAccessor message) { return new List<int>(); }
    }
}

namespace Autodesk.Revit.Exceptions
{
    public class ApplicationException : Exception
    {
        public ApplicationException(string message) : base(message) { }
    }

    public class ArgumentException : ApplicationException { public ArgumentException(string message) : base(message) { } }
    public class InvalidOperationException : ApplicationException { public InvalidOperationException(string message) : base(message) { } }
    public class FileNotFoundException : ApplicationException { public FileNotFoundException(string message) : base(message) { } }
}
