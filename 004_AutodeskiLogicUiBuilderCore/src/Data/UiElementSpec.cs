using System;
using System.Xml.Serialization;

namespace Autodesk.iLogic.UiBuilderCore.Data
{
	/// <summary>
	/// Base class of every element of a form specification: controls, containers and the form.
	/// The XmlInclude list lets XmlSerializer write and read a form holding every kind of spec.
	/// </summary>
	[XmlInclude(typeof(FormSpecification)), XmlInclude(typeof(ControlSpecGroupBase)),
	 XmlInclude(typeof(ControlGroupSpec)), XmlInclude(typeof(ControlTabGroupSpec)),
	 XmlInclude(typeof(ControlRowSpec)), XmlInclude(typeof(ControlColumnSpec)),
	 XmlInclude(typeof(PictureFolderSpec)), XmlInclude(typeof(PictureSourceSpec)),
	 XmlInclude(typeof(PictureControlSpec)), XmlInclude(typeof(FormButtonControlSpec)),
	 XmlInclude(typeof(iLogicRuleControlSpec)), XmlInclude(typeof(iLogicExternalRuleControlSpec)),
	 XmlInclude(typeof(ParameterControlSpec)), XmlInclude(typeof(SimpleParameterControlSpec)),
	 XmlInclude(typeof(NumericParameterControlSpec)), XmlInclude(typeof(TextParameterControlSpec)),
	 XmlInclude(typeof(MultiValueParameterControlSpec)), XmlInclude(typeof(MultiValueNumericParameterControlSpec)),
	 XmlInclude(typeof(MultiValueTextParameterControlSpec)), XmlInclude(typeof(BooleanParameterControlSpec)),
	 XmlInclude(typeof(iPropertyControlSpec)), XmlInclude(typeof(TextPropertyControlSpec)),
	 XmlInclude(typeof(NumericPropertyControlSpec)), XmlInclude(typeof(BooleanPropertyControlSpec)),
	 XmlInclude(typeof(DatePropertyControlSpec))]
	public abstract class UiElementSpec
	{
		public string Name { get; set; }

		public Guid Guid { get; set; }

		/// <summary>
		/// Give the element a new Guid if it has none yet.
		/// </summary>
		public void EnsureGuid()
		{
			if (Guid == Guid.Empty)
				Guid = Guid.NewGuid();
		}

		/// <summary>
		/// Rename a parameter that this element shows; true if anything changed.
		/// </summary>
		public virtual bool RenameParameter(string oldName, string newName) { return false; }

		/// <summary>
		/// Rename a rule that this element runs; true if anything changed.
		/// </summary>
		public virtual bool RenameRule(string oldName, string newName) { return false; }

		/// <summary>
		/// The name of the model object (parameter, rule, iProperty) this element shows.
		/// </summary>
		public virtual string InventorObjectDisplayName { get { return Name; } }

		/// <summary>
		/// True if the size constraints apply to the height rather than the width.
		/// </summary>
		[XmlIgnore]
		public virtual bool SizeConstraintsUseHeight { get { return false; } }
	}
}
