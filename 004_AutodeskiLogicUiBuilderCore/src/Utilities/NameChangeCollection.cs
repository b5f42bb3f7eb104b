using System.Collections.Generic;
using Autodesk.iLogic.UiBuilderCore.Storage;

namespace Autodesk.iLogic.UiBuilderCore.Utilities
{
	/// <summary>
	/// Represents a set of name changes, for example when files change or when the source code changes.
	/// </summary>
	public class NameChangeCollection
	{
		private Dictionary<string, string> nameMap = new Dictionary<string, string>();

		public IDictionary<string, string> NameMap { get { return nameMap; } }

		/// <summary>
		/// The map always runs original name to latest name. Example: A→B then B→C leaves A→C, and
		/// a later C→A removes the entry entirely.
		/// </summary>
		public void AddNameChange(NameChange nameChange)
		{
			//
			// Check to see if this new name corresponds to one we've already stored.
			// This would happen if a file name has changed twice... we have to remember
			// its original name, and its original name is the new name in the first
			// name change.
			//
			foreach (KeyValuePair<string, string> kvp in nameMap)
				if (kvp.Value == nameChange.OldName)
				{
					//
					// If the name changed back to the original name, remove it
					// from the nameMap
					//
					if (kvp.Key == nameChange.NewName)
						nameMap.Remove(kvp.Key);
					//
					// Else store the new name
					//
					else
						nameMap[kvp.Key] = nameChange.NewName;

					// Only the first chained entry is updated, so the same old name never produces
					// two entries.
					return;
				}

			//
			// Just update the name map.
			//
			nameMap[nameChange.OldName] = nameChange.NewName;
		}

		/// <summary>
		/// Search through the name map for the supplied new name and return the original
		/// name if it is there.  If the new name is not found, just return it.
		/// </summary>
		/// <param name="newName">The name to search for.</param>
		/// <returns>The original name corresponding to the supplied name, or the supplied name if no previous name is found.</returns>
		public string GetOriginalName(string newName)
		{
			// A linear scan over values; if two originals map to the same new name, whichever the
			// dictionary enumerates first wins.
			foreach (KeyValuePair<string, string> kvp in nameMap)
				if (kvp.Value == newName)
					return kvp.Key;

			return newName;
		}

		/// <summary>
		/// Go through the list of form name changes--each of these corresponds to
		/// a file name change also--and change the names in the storage map.
		/// </summary>
		/// <param name="storage"></param>
		public void ChangeFormNames(UiStorage storage)
		{
			// Only names with an existing form specification are renamed; other entries stay in
			// the map untouched.
			foreach (KeyValuePair<string, string> kvp in nameMap)
				if (storage.FormSpecificationExists(kvp.Key))
					storage.Rename(kvp.Key, kvp.Value);
		}
	}
}
