using System;
using System.ComponentModel;
using System.Xml.Serialization;

namespace Autodesk.iLogic.UiBuilderCore.Data
{
	/// <summary>
	/// Specification of a dialog box to be displayed to the user in iLogic.
	///
	/// This class is not a ControlSpec, because it is never added to another UI element
	/// container spec as a component.  FormSpecs do not contain dialog boxes.
	///
	/// However, it will always contain a root control spec and therefore inherits from
	/// UiElementSpecContainer.
	/// </summary>
	public class FormSpecification : UiElementContainerSpec
	{
		/// <summary>
		/// The style of the form, an example of which would be "Windows7".  It can also
		/// be the built-in "Light" or "DarkCurves" or "DarkNoCurves" styles.
		/// </summary>
		public StyleAndSkinName StyleAndSkinName { get; set; }

		/// <summary>
		/// If true, a right click on the form will show a context menu that
		/// will allow users to customize the form.
		/// </summary>
		public bool AllowCustomization { get; set; }

		/// <summary>
		/// This is the selection of predefined buttons for the form.
		/// </summary>
		public FormPredefinedButtonsEnum PredefinedButtons { get; set; }

		/// <summary>
		/// Whether the form is a modal or non-modal form.
		/// </summary>
		public bool Modal { get; set; }

		/// <summary>
		/// Specifies whether to show borders on items within the form.
		/// </summary>
		[DefaultValue(false)]
		public bool ItemBordersVisible { get; set; }

		/// <summary>
		/// If true, the form is a launcher combining rules and forms organized in groups into one form
		/// </summary>
		/// <value><c>true</c> if this form is a launcher page; otherwise, <c>false</c>.</value>
		[DefaultValue(false)]
		public bool IsLauncherPage { get; set; }

		/// <summary>
		/// Specifies whether this form should be shown when performing the native Inventor "Place Component" function
		/// </summary>
		/// <value><c>true</c> if show on place component; otherwise, <c>false</c>.</value>
		[DefaultValue(false)]
		public bool ShowOnPlaceComponent { get; set; }

		/// <summary>
		/// The parameterless constructor, which XmlSerializer uses, never makes a launcher page, so
		/// IsLauncherPage must come from the XML.
		/// </summary>
		public FormSpecification()
		{
			this.StyleAndSkinName = new StyleAndSkinName();
			this.AllowCustomization = true;
			this.PredefinedButtons = FormPredefinedButtonsEnum.Done;
		}
		public FormSpecification(string name) : this()
		{
			Name = name;
			// A form is a launcher only when its name exactly equals LauncherUiName; launchers get
			// no customization and no predefined buttons.
			IsLauncherPage = Name == LauncherUiName;
			AllowCustomization = !IsLauncherPage;
			if (IsLauncherPage)
				PredefinedButtons = FormPredefinedButtonsEnum.None;
		}

		public static readonly string LauncherUiName = "iLogicBrowserUiFormSpecification";

		/// <summary>
		/// Copies only the Guid from baseForm; every other setting comes from the name-based
		/// defaults.
		/// </summary>
		public FormSpecification(string name, FormSpecification baseForm)
			: this(name)
		{
			this.Guid = baseForm.Guid;
		}

		/// <summary>
		/// Returns true if changes made on the form immediately change the model.
		/// Returns false if changes on the form do not take effect until clicking
		/// Done or Apply.
		///
		/// This is false when the OK/Cancel buttons are present, or any rule button
		/// applies values to the model.
		/// </summary>
		[XmlIgnore]
		public bool ChangesModelImmediately
		{
			get
			{
				//
				// If the OK/Cancel buttons are present, changes are not applied
				//
				if (PredefinedButtons == FormPredefinedButtonsEnum.OkCancel ||
					PredefinedButtons == FormPredefinedButtonsEnum.OkCancelApply)
					return false;

				//
				// Else if there are form rule buttons with apply, not
				// applied immediately
				//
				return !HasRuleButtonWithApply;
			}
		}
	}
}
