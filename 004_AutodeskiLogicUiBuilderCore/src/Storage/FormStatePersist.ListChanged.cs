using System;
using System.Collections.Generic;

namespace Autodesk.iLogic.UiBuilderCore.Storage
{
	public partial class FormStatePersist
	{
		/// <summary>
		/// True if the two lists differ in presence, length or any item (compared in order).
		/// </summary>
		private static bool ListChanged<T>(List<T> list, List<T> original) where T : IEquatable<T>
		{
			if (list == null || original == null)
				return list != original;
			if (list.Count != original.Count)
				return true;
			for (int i = 0; i < list.Count; i++)
				if (!list[i].Equals(original[i]))
					return true;
			return false;
		}
	}
}
