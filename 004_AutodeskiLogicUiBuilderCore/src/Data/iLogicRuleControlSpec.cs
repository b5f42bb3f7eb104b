/*
 * A rule button holds the rule it runs and its behavior; renaming that rule updates the rule name
 * and the control name, and the apply and close flags come from the behavior.
 */
using System.Xml.Serialization;

namespace Autodesk.iLogic.UiBuilderCore.Data
{
	/// <summary>
	/// Class that represents an iLogic rule installed in the model file.
	/// </summary>
	public class iLogicRuleControlSpec : ButtonControlSpec
	{
		public string RuleName { get; set; }
		public RuleButtonBehavior RuleButtonBehavior { get; set; }

		#region Implementation of ControlSpec

		public override string InventorObjectDisplayName { get { return RuleName; } }

		public override bool RenameRule(string oldName, string newName)
		{
			if (oldName != RuleName)
				return false;

			RuleName = newName;

			// Every occurrence is replaced, so a control named Rule1Button becomes SizeButton when
			// Rule1 is renamed to Size.
			if (!string.IsNullOrEmpty(Name))
				Name = Name.Replace(oldName, newName);
			return true;
		}

		[XmlIgnore]
		public bool IsApplyButton
		{
			get
			{
				return this.RuleButtonBehavior == RuleButtonBehavior.ApplyValuesAndRunRule ||
					   this.RuleButtonBehavior == RuleButtonBehavior.ApplyValuesCloseAndRunRule;
			}
		}

		[XmlIgnore]
		public bool IsCloseButton
		{
			get
			{
				return this.RuleButtonBehavior == RuleButtonBehavior.ApplyValuesCloseAndRunRule ||
					   this.RuleButtonBehavior == RuleButtonBehavior.CloseAndRunRule;
			}
		}

		#endregion
	}
}
