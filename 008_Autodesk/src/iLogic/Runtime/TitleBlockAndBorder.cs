/*
 * Reads and replaces a sheet's title block and border by definition name. SetTitleBlock and
 * SetBorder share FindDefinition, which looks in the drawing first and otherwise opens the
 * resource file and copies the named definition in. Each failure raises an ArgumentException with
 * the caller's messages. PromptedValues lines the caller's name/value pairs up with the
 * definition's fields. After placing, the previous definition is removed unless extra resources
 * are kept, it is the same definition, or another sheet still uses it.
 */
using System;
using System.Globalization;
using System.IO;
using iLogic;
using Inventor;
using Autodesk.iLogic.Runtime.Resources;

namespace Autodesk.iLogic.Runtime
{
	/// <summary>
	/// The title block and border of a sheet: read their names, or place them by name. A definition
	/// is taken from the drawing, else copied from the drawing's resource file when one is set.
	/// Without KeepExtraResources, a definition that no sheet uses after the change is removed.
	/// </summary>
	internal class TitleBlockAndBorder
	{
		private readonly Sheet m_sheet;
		private readonly DrawingDocument m_doc;
		private readonly InventorServerObject m_app;
		private readonly string m_resourceFile;
		private readonly bool m_keepExtraResources;

		public TitleBlockAndBorder(Sheet sheet, DrawingDocument doc, InventorServerObject app, string resourceFile, bool keepExtraResources)
		{
			m_sheet = sheet;
			m_doc = doc;
			m_app = app;
			m_resourceFile = resourceFile;
			m_keepExtraResources = keepExtraResources;
		}

		public string GetTitleBlockName()
		{
			// An empty string, not null, stands for a sheet with no title block.
			return m_sheet.TitleBlock == null ? string.Empty : m_sheet.TitleBlock.Definition.Name;
		}

		public string GetBorderName()
		{
			return m_sheet.Border == null ? string.Empty : m_sheet.Border.Definition.Name;
		}

		public void SetTitleBlock(string titleBlockName, string[] promptedEntries)
		{
			// The old definition is read before AddTitleBlock replaces the sheet's title block.
			// The sheet check below runs after the add, so this sheet already counts as using the
			// new one.
			TitleBlockDefinition old = m_sheet.TitleBlock == null ? null : m_sheet.TitleBlock.Definition;
			TitleBlockDefinition definition = FindDefinition(m_doc.TitleBlockDefinitions, d => d.TitleBlockDefinitions,
				d => d.CopyTo(m_doc), titleBlockName, "Sheet.TitleBlock", ExceptionMsgs.TitleBlockNotFound, ExceptionMsgs.TitleBlockNotFoundInFile);
			m_sheet.AddTitleBlock(definition, PromptedValues(definition.PromptedFields, promptedEntries));
			// Setting the name already in use keeps its definition, because old then equals
			// definition.
			if (!m_keepExtraResources && old != null && old != definition &&
				!m_doc.Sheets.Exists(s => s.TitleBlock != null && s.TitleBlock.Definition == old))
				m_doc.TitleBlockDefinitions.Remove(old);
		}

		public void SetBorder(string borderName, string[] promptedEntries)
		{
			BorderDefinition old = m_sheet.Border == null ? null : m_sheet.Border.Definition;
			BorderDefinition definition = FindDefinition(m_doc.BorderDefinitions, d => d.BorderDefinitions,
				d => d.CopyTo(m_doc), borderName, "Sheet.Border", ExceptionMsgs.BorderNotFound, ExceptionMsgs.BorderNotFoundInFile);
			m_sheet.AddBorder(definition, PromptedValues(definition.PromptedFields, promptedEntries));
			if (!m_keepExtraResources && old != null && old != definition &&
				!m_doc.Sheets.Exists(s => s.Border != null && s.Border.Definition == old))
				m_doc.BorderDefinitions.Remove(old);
		}

		private T FindDefinition<T>(NamedList<T> inDrawing, Func<DrawingDocument, NamedList<T>> inResource, Func<T, T> copyIn,
			string name, string apiName, string notFound, string notFoundInFile) where T : class, INamed
		{
			T definition = inDrawing.Find(d => d.Name == name);
			if (definition != null)
				return definition;
			// With no resource file set, a name missing from the drawing fails at once without
			// touching the file system.
			if (string.IsNullOrEmpty(m_resourceFile))
				throw new ArgumentException(string.Format(CultureInfo.CurrentCulture, notFound, apiName, name));

			string resourcePath = FileUtil.AbsoluteFileNameRelativeToDoc(m_resourceFile, m_doc, m_app, true);
			if (!File.Exists(resourcePath))
				throw new ArgumentException(string.Format(CultureInfo.CurrentCulture, ExceptionMsgs.DrawingResourceFileNotFound, apiName, resourcePath));
			DrawingDocument resourceDoc;
			try
			{
				// Any failure to open, or a file that is not a drawing, ends as the same
				// cannot-be-opened error.
				resourceDoc = m_app.Documents.Open(resourcePath, false) as DrawingDocument;
			}
			catch (Exception)
			{
				resourceDoc = null;
			}
			if (resourceDoc == null)
				throw new ArgumentException(string.Format(CultureInfo.CurrentCulture, ExceptionMsgs.DrawingResourceFileCannotBeOpened, apiName, resourcePath));

			definition = inResource(resourceDoc).Find(d => d.Name == name);
			if (definition == null)
				throw new ArgumentException(string.Format(CultureInfo.CurrentCulture, notFoundInFile, apiName, name, resourcePath));
			// The result is what copyIn returns, which the callers produce by copying the resource
			// file's definition into this drawing.
			return copyIn(definition);
		}

		/// <summary>
		/// The values of the definition's prompted fields, in its order, from entries given as
		/// "fieldName1", "fieldValue1", ...; a field that is not given gets an empty value.
		/// </summary>
		private static string[] PromptedValues(string[] fields, string[] promptedEntries)
		{
			if (fields == null)
				return new string[0];
			string[] values = new string[fields.Length];
			for (int i = 0; i < fields.Length; i++)
			{
				values[i] = string.Empty;
				// Entries are read in pairs, and an odd trailing name is ignored. A field named
				// twice takes its last value, e.g. fields A,B with entries B,2,A,1,B,3 give 1,3.
				for (int k = 0; k + 1 < promptedEntries.Length; k += 2)
					if (promptedEntries[k] == fields[i])
						values[i] = promptedEntries[k + 1];
			}
			return values;
		}
	}
}
