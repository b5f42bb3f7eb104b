/*
 * Records an old and a new name; Changed is set only by the two-argument constructor and stays
 * false otherwise.
 */
using System.Xml.Serialization;

namespace Autodesk.iLogic.UiBuilderCore.Utilities
{
	/// <summary>
	/// Represents a single name change.
	/// </summary>
	public class NameChange
	{
		public string OldName { get; private set; }
		public string NewName { get; private set; }
		public bool Changed { get; private set; }
		public NameChange() { }
		public NameChange(string oldName, string newName)
		{
			OldName = oldName;
			NewName = newName;
			Changed = oldName != newName;
		}
	}
}
