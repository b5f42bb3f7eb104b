using System.Xml.Serialization;

namespace Autodesk.iLogic.UiBuilderCore.Data
{
	/// <summary>
	/// Class that represents an iLogic parameter control that can be added to a custom form or a default form.
	/// Derived classes represent particular flavors of parameter control.
	/// </summary>
	public class ParameterControlSpec : ValueControlSpec
	{
		public string ParameterName { get; set; }

		public ControlType EditControlType { get; set; }

		public override string InventorObjectDisplayName { get { return ParameterName; } }

		#region Implementation of IControlSpec

		public override bool DependsOnParameter(string parameterName)
		{
			return string.IsNullOrEmpty(parameterName) || parameterName == ParameterName;
		}

		/// <summary>
		/// The base result is kept even when this control's parameter does not match.
		/// </summary>
		public override bool RenameParameter(string oldName, string newName)
		{
			bool ret = base.RenameParameter(oldName, newName);
			if (oldName != ParameterName)
				return ret;

			ParameterName = newName;

			// Replaces every occurrence of the old name within Name, including inside longer
			// names.
			if (!string.IsNullOrEmpty(Name))
				Name = Name.Replace(oldName, newName);
			return true;
		}

		/// <summary>
		/// For parameter controls, use the edit type of the control to
		/// determine whether width or height is used for size constraints.
		/// </summary>
		[XmlIgnore]
		public override bool SizeConstraintsUseHeight
		{
			get
			{
				// Single-line editors size by width; every other edit type, such as sliders or
				// lists, sizes by height.
				return EditControlType != ControlType.TextBox &&
					EditControlType != ControlType.ComboBox &&
					EditControlType != ControlType.TrueOrFalse &&
					EditControlType != ControlType.CheckBox;
			}
		}

		#endregion
	}

	/// <summary>
	/// Class that represents an iLogic parameter control with a numeric value
	/// that can be added to a custom form or a default form.  It is useful for
	/// doing dynamic casts in C# code, but otherwise behaves identically to its
	/// base class.
	/// </summary>
	public class SimpleParameterControlSpec : ParameterControlSpec
	{
		public SimpleParameterControlSpec()
		{
			this.EditControlType = ControlType.TextBox;
		}
	}

	/// <summary>
	/// Class that represents a parameter control for a numeric parameter that will be
	/// added to a custom form or a default form.
	/// </summary>
	public class NumericParameterControlSpec : SimpleParameterControlSpec
	{
		public TrackBarProperties TrackBarProperties { get; set; }
		public NumericParameterControlSpec()
		{
			// Defaults give a 1 to 10 range in steps of 1.
			this.TrackBarProperties = new TrackBarProperties();
		}
	}


	/// <summary>
	/// Class that represents a parameter control for a text parameter that will be
	/// added to a custom form or a default form.
	/// </summary>
	public class TextParameterControlSpec : SimpleParameterControlSpec
	{
		public static readonly int DefaultMinimumLinesToShow = 2;
		public int MinimumLinesToShow { get; set; }
		public TextParameterControlSpec()
		{
			this.MinimumLinesToShow = DefaultMinimumLinesToShow;
		}
	}

	/// <summary>
	/// Class that represents a parameter control for a multi-value parameter that will
	/// be added to a custom form or a default form.
	/// </summary>
	public class MultiValueParameterControlSpec : ParameterControlSpec
	{
		public static readonly int DefaultMinimumItemsToShow = 2;
		public bool AllowCustomValues { get; set; }
		public int MinimumItemsToShow { get; set; }
		public int RadioGroupColumnCount { get; set; }

		public MultiValueParameterControlSpec()
		{
			// The base default of a combo box, which sizes by width.
			this.EditControlType = ControlType.ComboBox;	// combo boxes to start
			this.MinimumItemsToShow = DefaultMinimumItemsToShow; // min parameter items to show for MVLs
			// One column keeps the radio buttons in a single vertical list.
			this.RadioGroupColumnCount = 1;	// add radio buttons in one column initially
		}
	}

	/// <summary>
	/// Class that represents a parameter control for a multi-value
	/// numeric parameter that will be added to a custom form or a
	/// default form.  It is useful for doing dynamic casts in C#
	/// code, but otherwise behaves identically to its base class
	/// </summary>
	public class MultiValueNumericParameterControlSpec : MultiValueParameterControlSpec
	{
	}

	/// <summary>
	/// Class that represents a parameter control for a multi-value textual
	/// parameter that will be added to a custom form or a default form.  It
	/// is useful for doing dynamic casts in C# code, but otherwise behaves
	/// identically to its base class
	/// </summary>
	public class MultiValueTextParameterControlSpec : MultiValueParameterControlSpec
	{
	}

	/// <summary>
	/// Class that represents a parameter control for a boolean parameter that
	/// will be added to a custom form or a default form.
	/// </summary>
	public class BooleanParameterControlSpec : ParameterControlSpec
	{
		public BooleanParameterControlSpec()
		{
			// TrueOrFalse sizes by width in SizeConstraintsUseHeight.
			this.EditControlType = ControlType.TrueOrFalse;
		}
	}
}
