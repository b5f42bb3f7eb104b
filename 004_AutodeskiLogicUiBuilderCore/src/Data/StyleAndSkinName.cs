/*
 * Names a form style and an optional skin, compared by value so that two instances with the same
 * names are equal.
 */
namespace Autodesk.iLogic.UiBuilderCore.Data
{
	public class StyleAndSkinName
	{
		public const string DefaultName = "Default";

		public string StyleName { get; set; }

		public string SkinName { get; set; }

		public StyleAndSkinName()
		{
			this.StyleName = DefaultName;
		}

		public StyleAndSkinName(string styleName)
		{
			this.StyleName = styleName;
		}

		public StyleAndSkinName(string styleName, string skinName)
		{
			this.StyleName = styleName;
			this.SkinName = skinName;
		}

		#region Implementation of Object

		public override bool Equals(object obj)
		{
			StyleAndSkinName o = obj as StyleAndSkinName;
			if (o != null)
				return StyleName == o.StyleName && SkinName == o.SkinName;

			// For anything that is not a StyleAndSkinName, null included, this is reference
			// equality and so returns false.
			return base.Equals(obj);
		}

		public override int GetHashCode()
		{
			// Null names hash as zero, which keeps the hash consistent with Equals treating two
			// null names as equal.
			return (StyleName != null ? StyleName.GetHashCode() : 0) + (SkinName != null ? SkinName.GetHashCode() : 0);
		}

		#endregion
	}
}
