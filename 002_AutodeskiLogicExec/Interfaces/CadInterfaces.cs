using System.Diagnostics;
using Inventor;

namespace Autodesk.iLogic.Interfaces
{
    /// <summary>
    /// "ThisDoc" of a rule: the document the rule runs on, its file name forms and operations.
    /// </summary>
    public interface ICadDoc
    {
        Document Document { get; }
        Document ModelDocument { get; }
        string get_FileName(bool withExtension);
        string get_FileName();
        string Path { get; }
        string get_PathAndFileName(bool withExtension);
        string get_PathAndFileName();
        string WorkspacePath { get; set; }
        string ChangeExtension(string extension);
        void Save();
        Process Launch(string fileName);
    }

    /// <summary>
    /// "ThisDrawing" of a rule: the drawing document and its sheets.
    /// </summary>
    public interface ICadDrawing
    {
        ICadDrawingSheet ActiveSheet { get; }
        ICadDrawingSheet get_Sheet(string sheetName);
        DrawingDocument Document { get; }
        Document ModelDocument { get; }
        string ResourceFileName { get; set; }
        bool KeepExtraResources { get; set; }
    }

    /// <summary>
    /// A sheet of a drawing: size, views, title block and border.
    /// </summary>
    public interface ICadDrawingSheet
    {
        void ChangeSize(double customHeight, double customWidth, bool MoveBorderItems);
        void ChangeSize(string size, bool MoveBorderItems);
        string Name { get; }
        double Height { get; }
        double Width { get; }
        Sheet Sheet { get; }
        string Size { get; }
        ICadDrawingView get_View(string viewName);
        string TitleBlock { get; set; }
        string Border { get; set; }
        void SetTitleBlock(string titleBlockName, params string[] promptedEntries);
        void SetBorder(string borderName, params string[] promptedEntries);
    }

    /// <summary>
    /// A view on a drawing sheet.
    /// </summary>
    public interface ICadDrawingView
    {
        DrawingView View { get; }
        string Name { get; }
        Document ModelDocument { get; }
    }
}
