using System;
using System.Diagnostics;
using System.Globalization;
using System.IO;
using Inventor;
using iLogic;
using Autodesk.iLogic.Runtime.Resources;
namespace Autodesk.iLogic.Runtime
{
	/// <summary>
	/// An Autodesk.iLogic.Interfaces.ICadDoc shell around
	/// an Inventor Document.
	/// </summary>
	public sealed class CadDoc : Autodesk.iLogic.Interfaces.ICadDoc
	{
		private readonly Document m_doc;
		private InventorServerObject m_server;

		#region Application operations

		/// <summary>
		/// Create a CAD-system-independent representation of a generic CAD document.
		/// This constructor can be used in "injected rule" contexts or anywhere the
		/// server can be obtained through Document.Parent.
		/// </summary>
		/// <param name="doc">An Inventor Document.</param>
		public CadDoc(Inventor.Document doc)
		{
			m_doc = doc;
		}

        /// <summary>
        /// Create a CAD-system-independent representation of a generic CAD document.
        /// </summary>
        /// <param name="doc">An Inventor Document.</param>
        /// <param name="app">A class behaving like an Inventor Application that inherits from InventorServerObject.</param>
        public CadDoc(Document doc, Application app)
            : this(doc, app as InventorServerObject)
        { }

        /// <summary>
        /// Create a CAD-system-independent representation of a generic CAD document.
        /// </summary>
        /// <param name="doc">An Inventor Document.</param>
        /// <param name="server">An Inventor InventorServer.</param>
        public CadDoc(Inventor.Document doc, Inventor.InventorServer server)
            : this(doc, (InventorServerObject)server)
        { }

        /// <summary>
        /// Create a CAD-system-independent representation of a generic CAD document.
        /// </summary>
        /// <param name="doc">An Inventor Document.</param>
        /// <param name="server">An Inventor InventorServerObject.</param>
        public CadDoc(Inventor.Document doc, Inventor.InventorServerObject server)
        {
            m_doc = doc;
            m_server = server;
        }

        /// <summary>
        /// Returns an Inventor Document.
        /// </summary>
        public Document Document
        {
            get
            {
                return m_doc;
            }
        }

        /// <summary>
        /// Returns the model document if the document is a drawing document.
        /// </summary>
        public Document ModelDocument
        {
            get
            {
                // Non-drawing documents are their own model document; for a drawing the result may
                // be null when no view references a model.
                return (m_doc.DocumentType == DocumentTypeEnum.kDrawingDocumentObject)
                    ? GetModelDocument(m_doc as DrawingDocument)
                    : m_doc;
            }
        }

        private InventorServerObject InventorServerObject
        {
            get
            {
                if (m_server != null)
                {
                    return m_server;
                }
                else
                {
                    // The server is resolved lazily from the document's parent the first time it
                    // is needed and cached, so constructors that get no server still work when
                    // Document.Parent is an InventorServerObject.
                    m_server = m_doc.Parent as InventorServerObject;
                    return m_server;
                }
            }
        }

        /// <summary>
        /// Returns the file name of the document.
        /// </summary>
        /// <param name="withExtension">Determines if the returned file name is returned with the file extension .ipt, .iam, .ipn, .idw, or .dwg</param>
        public string get_FileName(bool withExtension)
        {
            string fileName = m_doc.FullFileName;
            // A document that was never saved has no file name, and empty is returned so the Path
            // calls below never see null or empty.
            if (string.IsNullOrEmpty(fileName))
            {
                return string.Empty;
            }

            return ((withExtension) ? System.IO.Path.GetFileName(fileName) : System.IO.Path.GetFileNameWithoutExtension(fileName));
        }

        /// <summary>
        /// Returns the file name of the document, without extension
        /// </summary>
        public string get_FileName()
        {
            return get_FileName(false);
        }

        /// <summary>
        /// Returns the path of the document's file
        /// </summary>
        public string Path
        {
            get
            {
                string fileFullPath = m_doc.FullFileName;
                if (string.IsNullOrEmpty(fileFullPath))
                {
                    return string.Empty;
                }

                return System.IO.Path.GetDirectoryName(fileFullPath);
            }
        }

        /// <summary>
        /// Returns the path and file name of the document
        /// </summary>
        /// <param name="withExtension">Determines if the returned file name is returned with the file extension.</param>
        public string get_PathAndFileName(bool withExtension)
        {
            // If no associated file, return empty string for Path\FileName.
            if (string.IsNullOrEmpty(m_doc.FullFileName))
            {
                return string.Empty;
            }

            // Built from the directory and the file name, so passing false drops only the
            // extension and keeps the folder.
            return System.IO.Path.Combine(this.Path, this.get_FileName(withExtension));
        }

        /// <summary>
        /// Returns the path and file name of the document, without extension
        /// </summary>
        public string get_PathAndFileName()
        {
            return get_PathAndFileName(false);
        }

        /// <summary>
        /// Gets the workspace path of the Inventor document.
        /// </summary>
        public string WorkspacePath
        {
            get
            {
                // The workspace comes from the active design project, not from the document's own
                // folder, and the setter ignores any value.
                return InventorServerObject.DesignProjectManager.ActiveDesignProject.WorkspacePath;
            }
            set
            {
            }
        }

        /// <summary>
        /// Performs a change extension operation on the document and passed all the parameters through.
        /// </summary>
        /// <returns>Returns a string containing the new filename.</returns>
        public string ChangeExtension(string extension)
        {
            // Only computes a name; nothing is renamed or saved. For example "C:\\a\\part.ipt"
            // with "pdf" gives "C:\\a\\part.pdf".
            return System.IO.Path.ChangeExtension(m_doc.FullFileName, extension);
        }

        /// <summary>
        /// Saves the file.
        /// </summary>
        public void Save()
        {
            // Saving is refused while a parameter change is on the call stack, so a rule triggered
            // by that change cannot save the document.
            if (StackTraceUtil.RunningUnderParameterChange())
            {
                throw new ArgumentException(string.Format(CultureInfo.CurrentCulture, ExceptionMsgs.CannotSaveTriggeredByParameterChange, "ThisDoc.Save"));
            }

            m_doc.Save();
        }

        /// <summary>
        /// Launches the file. Throws ArgumentException of the passed in file is invalid.
        /// </summary>
        /// <param name="fileName">The file to be launched </param>
        /// <returns>Returns a process if the file was launched, otherwise null.</returns>
        public Process Launch(string fileName)
        {
            // Relative names are resolved against the document's location before deciding how to
            // open them.
            string launchFilePath = FileUtil.AbsoluteFileNameRelativeToDoc(fileName, this.m_doc, this.InventorServerObject, true);
            try
            {
                string unused;
                // i-Drops are structured storage files
                // and will look like Inventor files until loaded.
                if (FileUtil.IsInventorFilename(launchFilePath, this.InventorServerObject) &&
                    System.IO.File.Exists(FileUtil.SplitInventorFileName(launchFilePath, out unused)))
                {
                    // Observed: When running inside Inventor, if you have a
                    // document of the same name open, Open returns a pointer
                    // to that open document, not the actual specified file.
                    // So we call Open without checking the return value and
                    // don't return a process, which wouldn't be relevant since
                    // this is all running within the current Inventor process.
                    this.InventorServerObject.Documents.Open(launchFilePath, true); // visible
                    return Process.GetCurrentProcess(); // in-proc for Inventor add-ins
                }
                else
                {
                    return Process.Start(launchFilePath); // CreateProcess API
                }
            }
            catch (Exception exc)
            {
                // Every failure, including from Process.Start, is rethrown as ArgumentException
                // carrying the rule-facing call name and the original message, with the original
                // as inner exception.
                throw new ArgumentException(string.Format(CultureInfo.CurrentCulture, ExceptionMsgs.ThisDocLaunchError, "ThisDoc.Launch", fileName) + Environment.NewLine + exc.Message, exc);
            }
        }

        #endregion

        #region Internal methods

        /// <summary>
        /// Returns the document referenced by the first view that has a referenced descriptor,
        /// scanning sheets and then views in collection order; null if none do.
        /// </summary>
        internal static Document GetModelDocument(DrawingDocument drawingDoc)
        {
            foreach (Sheet sheet in drawingDoc.Sheets)
            {
                foreach (DrawingView view in sheet.DrawingViews)
                {
                    if (view.ReferencedDocumentDescriptor != null)
                    {
                        return view.ReferencedDocumentDescriptor.ReferencedDocument as Document;
                    }
                }
            }
            return null;
        }

        #endregion
    }
}
