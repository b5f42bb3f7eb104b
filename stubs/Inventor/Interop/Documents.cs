// Stand-in for the host's document side (interop assembly Autodesk.Inventor.Interop, namespace Inventor):
// documents with file names, drawings with sheets, sizes, views, title blocks and borders, units of
// measure, the design project, assembly occurrences and balloons. Plain in-memory objects: they hold what
// the calls set and answer from it; the same object is returned for the same sheet or view each time.
using System;
using System.Collections.Generic;

namespace Inventor
{
    /// <summary>
    /// These enums number their members from zero, unlike the host's interop enums, whose members
    /// carry fixed values of their own, so only the member names match the host.
    /// </summary>
    public enum DocumentTypeEnum { kUnknownDocumentObject, kPartDocumentObject, kAssemblyDocumentObject, kDrawingDocumentObject }

    public enum UnitsTypeEnum { kDatabaseLengthUnits, kCentimeterLengthUnits, kMillimeterLengthUnits, kInchLengthUnits }

    public enum DrawingSheetSizeEnum
    {
        kDefaultDrawingSheetSize, kCustomDrawingSheetSize, kADrawingSheetSize, kBDrawingSheetSize, kCDrawingSheetSize,
        kDDrawingSheetSize, kEDrawingSheetSize, kFDrawingSheetSize, kA0DrawingSheetSize, kA1DrawingSheetSize,
        kA2DrawingSheetSize, kA3DrawingSheetSize, kA4DrawingSheetSize, k12x18InDrawingSheetSize,
        k18x24InDrawingSheetSize, k24x36InDrawingSheetSize, k30x42InDrawingSheetSize, k36x48InDrawingSheetSize,
        k9x12InDrawingSheetSize
    }

    // The types of the host's parameter-change handler (its frame signature is matched by name).
    public interface _Document { }
    public class Parameter { public string Name { get; set; } }
    public class NameValueMap { }
    public enum EventTimingEnum { kBefore, kAfter }
    public enum HandlingCodeEnum { kEventNotHandled, kEventHandled }

    public partial interface Document : _Document
    {
        DocumentTypeEnum DocumentType { get; }
        object Parent { get; }
        void Save();
    }

    public interface DrawingDocument : Document
    {
        /// <summary>
        /// Sheets, like every NamedList here, is a List indexed from 0 by number, unlike the host's
        /// collections, whose Item starts at 1.
        /// </summary>
        NamedList<Sheet> Sheets { get; }
        Sheet ActiveSheet { get; }
        UnitsOfMeasure UnitsOfMeasure { get; }
        NamedList<TitleBlockDefinition> TitleBlockDefinitions { get; }
        NamedList<BorderDefinition> BorderDefinitions { get; }
    }

    public interface AssemblyDocument : Document
    {
        AssemblyComponentDefinition ComponentDefinition { get; }
    }

    public interface InventorServerObject
    {
        Documents Documents { get; }
        DesignProjectManager DesignProjectManager { get; }
        TransientGeometry TransientGeometry { get; }
    }

    public interface INamed { string Name { get; } }

    /// <summary>A list whose string indexer finds an item by name and throws ArgumentException if none has it.</summary>
    public class NamedList<T> : List<T> where T : INamed
    {
        public T this[string name]
        {
            get
            {
                T item = Find(x => x.Name == name);
                if (item == null)
                    throw new ArgumentException("No item named '" + name + "'.", "name");
                return item;
            }
        }
    }

    public partial class StandInDocument
    {
        public virtual DocumentTypeEnum DocumentType { get { return DocumentTypeEnum.kPartDocumentObject; } }
        /// <summary>
        /// Parent stays null until a caller sets it, unlike the host, where a document's Parent is
        /// the application.
        /// </summary>
        public object Parent { get; set; }
        public bool Dirty { get; set; }
        public int SaveCount { get; private set; }
        /// <summary>
        /// Save writes no file in this stub: it only clears Dirty and counts the call, unlike the
        /// host, which saves the document to its file.
        /// </summary>
        public void Save() { Dirty = false; SaveCount++; }
    }

    public class StandInDrawingDocument : StandInDocument, DrawingDocument
    {
        public StandInDrawingDocument(string fullFileName, UnitsTypeEnum lengthUnits) : base(fullFileName)
        {
            Sheets = new NamedList<Sheet>();
            UnitsOfMeasure = new UnitsOfMeasure { LengthUnits = lengthUnits };
            TitleBlockDefinitions = new NamedList<TitleBlockDefinition>();
            BorderDefinitions = new NamedList<BorderDefinition>();
        }

        public override DocumentTypeEnum DocumentType { get { return DocumentTypeEnum.kDrawingDocumentObject; } }
        public NamedList<Sheet> Sheets { get; private set; }
        public UnitsOfMeasure UnitsOfMeasure { get; private set; }
        public NamedList<TitleBlockDefinition> TitleBlockDefinitions { get; private set; }
        public NamedList<BorderDefinition> BorderDefinitions { get; private set; }

        public Sheet ActiveSheet
        {
            get { return Sheets.Find(s => s.IsActive); }
        }

        /// <summary>Adds a sheet of the given size in database units (cm); the first one becomes active.</summary>
        public Sheet AddSheet(string name, double width, double height)
        {
            var sheet = new Sheet(this) { Name = name, Width = width, Height = height };
            sheet.IsActive = Sheets.Count == 0;
            Sheets.Add(sheet);
            return sheet;
        }
    }

    public class StandInAssemblyDocument : StandInDocument, AssemblyDocument
    {
        public StandInAssemblyDocument(string fullFileName) : base(fullFileName)
        {
            ComponentDefinition = new AssemblyComponentDefinition();
        }

        public override DocumentTypeEnum DocumentType { get { return DocumentTypeEnum.kAssemblyDocumentObject; } }
        public AssemblyComponentDefinition ComponentDefinition { get; private set; }
    }

    public partial class StandInServer : InventorServerObject
    {
        private readonly Documents m_documents = new Documents();
        private readonly DesignProjectManager m_projects = new DesignProjectManager();
        private readonly TransientGeometry m_geometry = new TransientGeometry();
        public Documents Documents { get { return m_documents; } }
        public DesignProjectManager DesignProjectManager { get { return m_projects; } }
        public TransientGeometry TransientGeometry { get { return m_geometry; } }
    }

    /// <summary>
    /// The documents the host knows: Open finds one by its file name, without any "&lt;representation&gt;";
    /// an existing file it was not given opens as a new empty document of the type its extension names
    /// (it reads no files).
    /// </summary>
    public class Documents : List<Document>
    {
        public List<string> Opened = new List<string>();

        public Document Open(string fullDocumentName, bool openVisible)
        {
            string fileName = fullDocumentName.Split('<')[0];
            Document doc = Find(d => string.Equals(d.FullFileName, fileName, StringComparison.OrdinalIgnoreCase));
            if (doc == null && System.IO.File.Exists(fileName))
            {
                string extension = System.IO.Path.GetExtension(fileName).ToLowerInvariant();
                doc = extension == ".iam" ? new StandInAssemblyDocument(fileName)
                    : extension == ".idw" || extension == ".dwg" ? new StandInDrawingDocument(fileName, UnitsTypeEnum.kDatabaseLengthUnits)
                    : new StandInDocument(fileName);
                Add(doc);
            }
            if (doc == null)
                throw new ArgumentException("Cannot open '" + fullDocumentName + "'.");
            Opened.Add(fullDocumentName);
            return doc;
        }
    }

    public class DesignProjectManager
    {
        public DesignProjectManager() { ActiveDesignProject = new DesignProject(); }
        public DesignProject ActiveDesignProject { get; set; }
    }

    public class DesignProject { public string WorkspacePath { get; set; } }

    public class UnitsOfMeasure
    {
        public UnitsTypeEnum LengthUnits { get; set; }

        private static double Centimeters(UnitsTypeEnum units)
        {
            switch (units)
            {
                case UnitsTypeEnum.kMillimeterLengthUnits: return 0.1;
                case UnitsTypeEnum.kInchLengthUnits: return 2.54;
                default: return 1.0;
            }
        }

        public double ConvertUnits(double value, UnitsTypeEnum inputUnits, UnitsTypeEnum outputUnits)
        {
            return value * Centimeters(inputUnits) / Centimeters(outputUnits);
        }
    }

    public class TransientGeometry
    {
        public Point2d CreatePoint2d(double x, double y) { return new Point2d { X = x, Y = y }; }
    }

    public class Point2d { public double X { get; set; } public double Y { get; set; } }

    public class Sheet : INamed
    {
        private readonly StandInDrawingDocument m_doc;

        internal Sheet(StandInDrawingDocument doc)
        {
            m_doc = doc;
            DrawingViews = new NamedList<DrawingView>();
            SketchedSymbols = new NamedList<SketchedSymbol>();
        }

        public string Name { get; set; }
        /// <summary>Height and width in database units (cm).</summary>
        public double Height { get; set; }
        public double Width { get; set; }
        private DrawingSheetSizeEnum m_size = DrawingSheetSizeEnum.kCustomDrawingSheetSize;

        /// <summary>Width and height (cm) of the preset sizes; setting a preset size sets both.</summary>
        private static readonly Dictionary<DrawingSheetSizeEnum, double[]> PresetSizes = new Dictionary<DrawingSheetSizeEnum, double[]>
        {
            { DrawingSheetSizeEnum.kADrawingSheetSize, new[] { 27.94, 21.59 } }, { DrawingSheetSizeEnum.kBDrawingSheetSize, new[] { 43.18, 27.94 } },
            { DrawingSheetSizeEnum.kCDrawingSheetSize, new[] { 55.88, 43.18 } }, { DrawingSheetSizeEnum.kDDrawingSheetSize, new[] { 86.36, 55.88 } },
            { DrawingSheetSizeEnum.kEDrawingSheetSize, new[] { 111.76, 86.36 } }, { DrawingSheetSizeEnum.kFDrawingSheetSize, new[] { 101.6, 71.12 } },
            { DrawingSheetSizeEnum.kA0DrawingSheetSize, new[] { 118.9, 84.1 } }, { DrawingSheetSizeEnum.kA1DrawingSheetSize, new[] { 84.1, 59.4 } },
            { DrawingSheetSizeEnum.kA2DrawingSheetSize, new[] { 59.4, 42.0 } }, { DrawingSheetSizeEnum.kA3DrawingSheetSize, new[] { 42.0, 29.7 } },
            { DrawingSheetSizeEnum.kA4DrawingSheetSize, new[] { 29.7, 21.0 } }, { DrawingSheetSizeEnum.k12x18InDrawingSheetSize, new[] { 45.72, 30.48 } },
            { DrawingSheetSizeEnum.k18x24InDrawingSheetSize, new[] { 60.96, 45.72 } }, { DrawingSheetSizeEnum.k24x36InDrawingSheetSize, new[] { 91.44, 60.96 } },
            { DrawingSheetSizeEnum.k30x42InDrawingSheetSize, new[] { 106.68, 76.2 } }, { DrawingSheetSizeEnum.k36x48InDrawingSheetSize, new[] { 121.92, 91.44 } },
            { DrawingSheetSizeEnum.k9x12InDrawingSheetSize, new[] { 22.86, 30.48 } },
        };

        public DrawingSheetSizeEnum Size
        {
            get { return m_size; }
            set
            {
                m_size = value;
                double[] size;
                if (PresetSizes.TryGetValue(value, out size))
                {
                    Width = size[0];
                    Height = size[1];
                }
            }
        }
        public bool IsModelSpaceSheet { get; set; }
        public bool IsActive { get; internal set; }
        public NamedList<DrawingView> DrawingViews { get; private set; }
        public NamedList<SketchedSymbol> SketchedSymbols { get; private set; }
        public TitleBlock TitleBlock { get; private set; }
        public Border Border { get; private set; }

        public void Activate()
        {
            foreach (Sheet s in m_doc.Sheets)
                s.IsActive = s == this;
        }

        /// <summary>Places the title block (replacing the one there); values follow the definition's prompted fields.</summary>
        public TitleBlock AddTitleBlock(TitleBlockDefinition definition, string[] promptedValues)
        {
            TitleBlock = new TitleBlock { Definition = definition, PromptedValues = promptedValues };
            return TitleBlock;
        }

        public Border AddBorder(BorderDefinition definition, string[] promptedValues)
        {
            Border = new Border { Definition = definition, PromptedValues = promptedValues };
            return Border;
        }
    }

    public class DrawingView : INamed
    {
        public string Name { get; set; }
        /// <summary>Centre, width and height in database units.</summary>
        public Point2d Position { get; set; }
        public double Width { get; set; }
        public double Height { get; set; }
        public double Scale { get; set; }
        public DocumentDescriptor ReferencedDocumentDescriptor { get; set; }
    }

    public class DocumentDescriptor { public object ReferencedDocument { get; set; } }

    /// <summary>A symbol placed on a sheet: centre, width and height in database units.</summary>
    public class SketchedSymbol : INamed
    {
        public string Name { get; set; }
        public Point2d Position { get; set; }
        public double Width { get; set; }
        public double Height { get; set; }
    }

    public class TitleBlockDefinition : INamed
    {
        public string Name { get; set; }
        public string[] PromptedFields { get; set; }

        /// <summary>Copies the definition into another drawing and returns the copy.</summary>
        public TitleBlockDefinition CopyTo(DrawingDocument target)
        {
            var copy = new TitleBlockDefinition { Name = Name, PromptedFields = PromptedFields };
            target.TitleBlockDefinitions.Add(copy);
            return copy;
        }
    }

    public class BorderDefinition : INamed
    {
        public string Name { get; set; }
        public string[] PromptedFields { get; set; }

        public BorderDefinition CopyTo(DrawingDocument target)
        {
            var copy = new BorderDefinition { Name = Name, PromptedFields = PromptedFields };
            target.BorderDefinitions.Add(copy);
            return copy;
        }
    }

    public class TitleBlock
    {
        public TitleBlockDefinition Definition { get; set; }
        public string[] PromptedValues { get; set; }
    }

    public class Border
    {
        public BorderDefinition Definition { get; set; }
        public string[] PromptedValues { get; set; }
    }

    // Assemblies: occurrences of component definitions.
    public class ComponentDefinition { }

    public class AssemblyComponentDefinition : ComponentDefinition
    {
        public AssemblyComponentDefinition() { Occurrences = new List<ComponentOccurrence>(); }
        public List<ComponentOccurrence> Occurrences { get; private set; }
    }

    public class ComponentOccurrence
    {
        public string Name { get; set; }
        public bool Suppressed { get; set; }
        public ComponentDefinition Definition { get; set; }
        /// <summary>The occurrences of a sub-assembly; null for a part.</summary>
        public List<ComponentOccurrence> SubOccurrences
        {
            get { var a = Definition as AssemblyComponentDefinition; return a == null ? null : a.Occurrences; }
        }
    }

    // Drawing annotations: curves with their model geometry, balloons with the parts-list rows they name.
    public class DrawingCurve { public object ModelGeometry { get; set; } }

    public class Edge { public ComponentOccurrence ContainingOccurrence { get; set; } }

    public class Balloon
    {
        public Balloon() { BalloonValueSets = new List<BalloonValueSet>(); }
        public bool Attached { get; set; }
        public List<BalloonValueSet> BalloonValueSets { get; private set; }
    }

    public class BalloonValueSet { public DrawingBOMRow ReferencedRow { get; set; } }

    public class DrawingBOMRow
    {
        public bool Custom { get; set; }
        public BOMRow BOMRow { get; set; }
    }

    public class BOMRow
    {
        public BOMRow() { ComponentDefinitions = new List<ComponentDefinition>(); }
        public List<ComponentDefinition> ComponentDefinitions { get; private set; }
    }
}
