using System.IO;
using System.Xml.Serialization;
using Autodesk.iLogic.UiBuilderCore.Data;

namespace Autodesk.iLogic.UiBuilderCore.Storage
{
	/// <summary>
	/// The stored forms: one XML file a form specification, named after the form, in one folder.
	/// </summary>
	public class UiStorage
	{
		private static readonly XmlSerializer serializer = new XmlSerializer(typeof(FormSpecification));

		public UiStorage(string folder)
		{
			Folder = folder;
		}

		public string Folder { get; private set; }

		private string FileName(string formName)
		{
			return Path.Combine(Folder, formName + ".xml");
		}

		public bool FormSpecificationExists(string formName)
		{
			return File.Exists(FileName(formName));
		}

		public void Save(FormSpecification form)
		{
			Directory.CreateDirectory(Folder);
			using (StreamWriter writer = new StreamWriter(FileName(form.Name)))
				serializer.Serialize(writer, form);
		}

		public FormSpecification Load(string formName)
		{
			using (StreamReader reader = new StreamReader(FileName(formName)))
				return (FormSpecification)serializer.Deserialize(reader);
		}

		/// <summary>
		/// Store the form under its new name, with the new name inside, and drop the old file.
		/// </summary>
		public void Rename(string oldName, string newName)
		{
			if (oldName == newName)
				return;
			FormSpecification form = Load(oldName);
			form.Name = newName;
			Save(form);
			File.Delete(FileName(oldName));
		}
	}
}
