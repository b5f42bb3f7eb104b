using System;
using System.Collections.Generic;
using System.Globalization;
using Autodesk.iLogic.Interfaces;
using Autodesk.iLogic.Runtime;
using Autodesk.iLogic.Runtime.Resources;
using iLogic;
using Inventor;

namespace Autodesk.iLogic.Runtime
{
	/// <summary>
	/// An Autodesk.iLogic.Interfaces.ICadDrawing shell around
	/// an Inventor drawing document.
	/// </summary>
	public class CadDrawing : Autodesk.iLogic.Interfaces.ICadDrawing
	{
		private DrawingDocument m_doc;
		private InventorServerObject m_app;
		private string m_resourceFileName = null;
		private const string CallingObjectName = "ThisDrawing";
		private readonly string m_failedInitDocName = null;

		/// <summary>
		/// Create a representation of a drawing document.
		/// </summary>
		/// <param name="doc">An Inventor drawing document.</param>
		/// <param name="app">A class behaving like an Inventor Application that inherits from InventorServerObject.</param>
		public CadDrawing(Document doc, Application app)
			: this(doc, app as InventorServerObject)
		{ }

		/// <summary>
		/// Create a representation of a drawing document.
		/// </summary>
		/// <param name="doc">An Inventor drawing document.</param>
		/// <param name="server">An Inventor server.</param>
		public CadDrawing(Inventor.Document doc, Inventor.InventorServer server)
			: this(doc, (InventorServerObject)server)
		{ }
		#region Application operations
		/// <summary>
		/// Create a representation of a drawing document.
		/// </summary>
		/// <param name="doc">An Inventor drawing document.</param>
		/// <param name="server">An Inventor InventorServerObject.</param>
		public CadDrawing(Inventor.Document doc, Inventor.InventorServerObject server)
		{
			// A non-drawing document does not throw here; its display name is kept and every later
			// access that calls DocumentCheck throws instead.
			if (doc.DocumentType == Inventor.DocumentTypeEnum.kDrawingDocumentObject)
			{
				m_doc = doc as DrawingDocument;
				m_app = server;
			}
			else
			{
				m_failedInitDocName = doc.DisplayName;
			}
		}

		/// <summary>
		/// Gets the active sheet on the drawing.
		/// </summary>
		public ICadDrawingSheet ActiveSheet
		{
			get
			{
				DocumentCheck();
				return LookUpSheet(m_doc.ActiveSheet);
			}
		}

		/// <summary>
		/// Gets a sheet object by name.
		/// </summary>
		/// <param name="sheetName">The name of the sheet.</param>
		/// <returns>The sheet object.</returns>
		public ICadDrawingSheet get_Sheet(string sheetName)
		{
			DocumentCheck();
			try
			{
				return LookUpSheet(m_doc.Sheets[sheetName]);
			}
			catch (ArgumentException)
			{
				// Only ArgumentException from the sheet lookup is turned into the sheet-not-found
				// message; other errors pass through.
				throw new ArgumentException(string.Format(CultureInfo.CurrentCulture, ExceptionMsgs.DrawingSheetNotFound, "ThisDrawing.Sheet", sheetName));
			}
		}

		/// <summary>
		/// Returns the DrawingDocument.
		/// </summary>
		public DrawingDocument Document
		{
			get
			{
				DocumentCheck();
				return m_doc;
			}
		}

		/// <summary>
		/// Returns the model document associated with the drawing.
		/// </summary>
		public Document ModelDocument
		{
			get
			{
				DocumentCheck();
				return CadDoc.GetModelDocument(m_doc);
			}
		}

		/// <summary>
		/// Returns a ResourceFileName value.
		/// </summary>
		public string ResourceFileName
		{
			get
			{
				return m_resourceFileName;
			}
			set
			{
				m_resourceFileName = value;
			}
		}

		private bool m_keepExtraResources = true;

		/// <summary>
		/// Gets or sets whether extra resources are kept when title blocks and borders are applied.
		/// </summary>
		public bool KeepExtraResources
		{
			get
			{
				return m_keepExtraResources;
			}
			set
			{
				m_keepExtraResources = value;
			}
		}
		#endregion

		#region Private helper methods

		/// <summary>
		/// One wrapper per sheet is cached so repeated lookups return the same CadDrawingSheet and
		/// its cached views.
		/// </summary>
		private Dictionary<Sheet, CadDrawingSheet> m_cadSheets = new Dictionary<Sheet, CadDrawingSheet>();

		private CadDrawingSheet LookUpSheet(Sheet sheet)
		{
			CadDrawingSheet cadSheet;
			if (m_cadSheets.TryGetValue(sheet, out cadSheet))
			{
				return cadSheet;
			}

			cadSheet = new CadDrawingSheet(this, sheet, m_app);
			m_cadSheets[sheet] = cadSheet;
			return cadSheet;
		}

		/// <summary>
		/// Checks to see if the document failed previously. Throws an exception if
		/// the m_failedInitDocName is not empty.
		/// </summary>
		private void DocumentCheck()
		{
			// A non-empty name here means construction was given a non-drawing, and the document
			// field is then null.
			if (!string.IsNullOrEmpty(m_failedInitDocName))
			{
				throw new ArgumentException(string.Format(CultureInfo.CurrentCulture, ExceptionMsgs.DocumentIsNotADrawing, CallingObjectName, m_failedInitDocName));
			}
		}
		#endregion
	}
}
