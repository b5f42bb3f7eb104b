using Inventor;

namespace Autodesk.iLogic.Runtime
{
	/// <summary>
	/// An Autodesk.iLogic.Interfaces.ICadDrawingView shell around a view of a drawing sheet.
	/// </summary>
	public class CadDrawingView : Autodesk.iLogic.Interfaces.ICadDrawingView
	{
		private readonly DrawingView m_view;
		private readonly CadDrawingSheet m_sheet;

		public CadDrawingView(DrawingView view, CadDrawingSheet sheet)
		{
			m_view = view;
			m_sheet = sheet;
		}

		/// <summary>
		/// The host's view; its sheet is activated first when required.
		/// </summary>
		public DrawingView View
		{
			get
			{
				m_sheet.ActivateSheetIfRequired();
				return m_view;
			}
		}

		public string Name
		{
			get { return m_view.Name; }
		}

		/// <summary>
		/// The document the view shows; null if it shows none.
		/// </summary>
		public Document ModelDocument
		{
			get
			{
				return m_view.ReferencedDocumentDescriptor == null ? null : m_view.ReferencedDocumentDescriptor.ReferencedDocument as Document;
			}
		}
	}
}
