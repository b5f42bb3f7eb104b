namespace Autodesk.iLogic.UiBuilderCore.Data
{
	/// <summary>
	/// A button that can run an external iLogic rule (from an .iLogicVb file).
	/// </summary>
	public class iLogicExternalRuleControlSpec : iLogicRuleControlSpec
	{
		/// <summary>
		/// Path of .iLogicVb rule file.
		/// </summary>
		public string Path { get; set; }

		/// <summary>
		/// Always false, so containers never count external rule buttons as renamed.
		/// </summary>
		public override bool RenameRule(string oldName, string newName)
		{
			// we can only rename the script file, not the rule inside it
			return false;
		}
	}
}
