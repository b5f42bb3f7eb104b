using System.ComponentModel;

namespace Autodesk.iLogic.UiBuilderCore.Data
{
	/// <summary>
	/// Represents a control that has a size and text alignment on a form. There is a class
	/// for each type of control that can be added to a form.
	/// </summary>
	public abstract class ControlSpec : UiElementSpec
	{
		[DefaultValue(ElementLocations.Left)]
		public ElementLocations TextLocation { get; set; }

		protected ControlSpec()
		{
			// Set here as well as in DefaultValue so that a value omitted from XML matches what
			// the serializer assumes.
			this.TextLocation = ElementLocations.Left;
		}

		/// <summary>
		/// Returns true if this control displays the specified iLogic parameter, or if parameterName
		/// is null, whether this control depends on iLogic parameters.
		/// </summary>
		/// <param name="parameterName"></param>
		/// <returns></returns>
		public virtual bool DependsOnParameter(string parameterName)
		{
			// default to false but derived classes that actually display iLogic
			// parameters should override this function to return true.
			// Derived classes that are place holders for these will also have
			// to be overridden.
			return false;
		}
	}
}
