using System;
using System.Xml.Serialization;

namespace Autodesk.iLogic.UiBuilderCore.Data
{
	/// <summary>
	/// Base class that represents an iProperty control that is added to a form.
	/// </summary>
	public class iPropertyControlSpec : ValueControlSpec
	{
		/// <summary>
		/// Generic "iProperty" name gives a generic meaning in DependsOnParameter.
		/// </summary>
		public const string GenericName = "iProperty";

		/// <summary>
		/// get/set the iProperty Property name that this control shows.
		/// </summary>
		public string PropertyName { get; set; }

		/// <summary>
		/// get/set the iProperty property set name that this control shows.
		/// </summary>
		public string PropertySetName { get; set; }

		/// <summary>
		/// Convert the supplied value to the property value.  This allows
		/// booleans (one type of property value) to be adapted to strings
		/// or other controls.
		/// </summary>
		/// <param name="value">The parameter value</param>
		/// <returns>The property value</returns>
		public virtual object ValueForProperty(object value) { return value; }

		public override string InventorObjectDisplayName { get { return PropertyName; } }

		#region Implementation of iControlSpec

		public override bool DependsOnParameter(string parameterName)
		{
			// Every iProperty control depends on the generic name, so a parameter name alone never
			// singles out one of these controls.
			return string.IsNullOrEmpty(parameterName) || parameterName == GenericName;
		}

		/// <summary>
		/// For iProperty controls, width is always used for size constraints.
		/// </summary>
		[XmlIgnore]
		public override bool SizeConstraintsUseHeight
		{
			// Always false for every iProperty subclass, including boolean and date ones.
			get { return false; }
		}

		#endregion
	}

	/// <summary>
	/// Class that represents a text iProperty control that is added to a custom form or a
	/// default form.
	/// </summary>
	public class TextPropertyControlSpec : iPropertyControlSpec
	{

	}

	/// <summary>
	/// Class that represents a numeric iProperty control that is added to a custom form or a
	/// default form.
	/// </summary>
	public class NumericPropertyControlSpec : TextPropertyControlSpec
	{

	}

	/// <summary>
	/// Class that represents a boolean iProperty control that is added to a custom form
	/// or a default form.
	/// </summary>
	public class BooleanPropertyControlSpec : iPropertyControlSpec
	{

	}

	/// <summary>
	/// Class that represents a date iProperty control that is added to a custom form
	/// or a default form.
	/// </summary>
	public class DatePropertyControlSpec : iPropertyControlSpec
	{

	}

	/// <summary>
	/// Class that identifies the iProperty set name and iProperty name of an
	/// iProperty.
	///
	/// This class is immutable.
	/// </summary>
	public class iPropertyIdentifier
	{
		public string PropertySetName { get; private set; }
		public string PropertyName { get; private set; }
		public iPropertyIdentifier(string propertySetName, string propertyName)
		{
			PropertySetName = propertySetName;
			PropertyName = propertyName;
		}

		public override bool Equals(object obj)
		{
			iPropertyIdentifier id = obj as iPropertyIdentifier;
			if (id == null)
				return false;

			return Equals(id);
		}

		public bool Equals(iPropertyIdentifier other)
		{
			// Two null iPropertyIdentifiers are never equal, for safety
			if (other == null)
				return false;

			return this.PropertySetName == other.PropertySetName && this.PropertyName == other.PropertyName;
		}

		public override int GetHashCode()
		{
			// Throws if either name is null. Adding the hashes means swapped set and property
			// names collide.
			return PropertySetName.GetHashCode() + PropertyName.GetHashCode();
		}

		public override string ToString()
		{
			// Example: set "Summary" and property "Title" give "Summary:Title".
			return PropertySetName + ":" + PropertyName;
		}
	}
}
