namespace iLogic
{
	using System;
	using System.IO;
	using Inventor;

	/// <summary>
	/// File names of rules and documents: relative names, Inventor file names.
	/// </summary>
	internal static class FileUtil
	{
		private static readonly string[] InventorExtensions = { ".ipt", ".iam", ".ipn", ".idw", ".dwg" };

		/// <summary>
		/// A relative name is taken from the document's folder; when no such file is there and
		/// searchWorkspace is set, from the active project's workspace if it is there.
		/// </summary>
		public static string AbsoluteFileNameRelativeToDoc(string fileName, Document doc, InventorServerObject server, bool searchWorkspace)
		{
			if (string.IsNullOrEmpty(fileName) || Path.IsPathRooted(fileName))
				return fileName;

			string unused;
			string docFolder = string.IsNullOrEmpty(doc.FullFileName) ? string.Empty : Path.GetDirectoryName(doc.FullFileName);
			string candidate = Path.Combine(docFolder, fileName);
			if (searchWorkspace && server != null && !File.Exists(SplitInventorFileName(candidate, out unused)))
			{
				string workspace = server.DesignProjectManager.ActiveDesignProject.WorkspacePath;
				if (!string.IsNullOrEmpty(workspace) && File.Exists(SplitInventorFileName(Path.Combine(workspace, fileName), out unused)))
					return Path.Combine(workspace, fileName);
			}
			return candidate;
		}

		/// <summary>
		/// True if the file (without any "&lt;representation&gt;" suffix) has an Inventor document extension.
		/// </summary>
		public static bool IsInventorFilename(string fileName, InventorServerObject server)
		{
			string unused;
			string extension = Path.GetExtension(SplitInventorFileName(fileName, out unused));
			return Array.Exists(InventorExtensions, e => string.Equals(e, extension, StringComparison.OrdinalIgnoreCase));
		}

		/// <summary>
		/// Splits a full document name "file.iam&lt;name&gt;" into the file name (returned) and the
		/// representation name between the angle brackets (empty if none).
		/// </summary>
		public static string SplitInventorFileName(string fullDocumentName, out string representation)
		{
			representation = string.Empty;
			int open = fullDocumentName.IndexOf('<');
			if (open <= 0 || !fullDocumentName.EndsWith(">", StringComparison.Ordinal))
				return fullDocumentName;

			representation = fullDocumentName.Substring(open + 1, fullDocumentName.Length - open - 2);
			return fullDocumentName.Substring(0, open);
		}
	}
}
