using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Xml.Serialization;
using Autodesk.iLogic.UiBuilderCore.Utilities;

namespace Autodesk.iLogic.UiBuilderCore.Data
{
	/// <summary>
	/// Abstract base class for containers of UiElementSpec's.  This class is extended
	/// by FormSpecification (the root), ControlSpecGroupBase (group boxes and tab groups),
	/// and the PictureFolderSpec (which is internal and unexposed).
	/// </summary>
	public abstract class UiElementContainerSpec : UiElementSpec
	{
		public FontDescription ContentsFont { get; set; }

		[DefaultValue(ElementLocations.Left)]
		public ElementLocations ContentsTextLocation { get; set; }

		/// <summary>
		/// The list is readonly and exposed directly through Items; XmlSerializer fills it through
		/// Add.
		/// </summary>
		private readonly List<UiElementSpec> m_specItems = new List<UiElementSpec>();

		protected UiElementContainerSpec()
		{
			ContentsFont = new FontDescription();
			ContentsTextLocation = ElementLocations.Left;
		}

		/// <summary>
		/// Get the base collection of items in the UI specification.
		/// </summary>
		public List<UiElementSpec> Items { get { return m_specItems; } }

		/// <summary>
		/// Determines whether the ContentsFont property holds a default font value, that is, a
		/// non-null font description that tells us to use the default UI font.  In this case,
		/// use XmlSerializer to skip this property when writing XML.
		/// </summary>
		/// <returns></returns>
		public bool ShouldSerializeContentsFont()
		{
			// A default font is left out of the XML, and reading it back gives a fresh default.
			return ContentsFont != null && !ContentsFont.IsDefault;
		}

		/// <summary>
		/// Add a child item to the container.  This should only be done buy XmlDeserializer.
		/// </summary>
		/// <param name="item"></param>
		public void Add(UiElementSpec item) { m_specItems.Add(item); }

		/// <summary>
		/// Clear all child items.  This should only be used by SyncUiSpecWithModel.
		/// </summary>
		public void ClearItems() { m_specItems.Clear(); }

		/// <summary>
		/// Return the number of items in our collection.
		/// </summary>
		public int ItemCount { get { return m_specItems.Count; } }

		#region Implementation of IControlSpec

		public override bool RenameParameter(string oldName, string newName)
		{
			bool ret = base.RenameParameter(oldName, newName);
			// Every child is visited with no short-circuit, so all matches get renamed.
			foreach (UiElementSpec elementSpec in m_specItems)
				ret |= elementSpec.RenameParameter(oldName, newName);

			return ret;
		}

		public override bool RenameRule(string oldName, string newName)
		{
			// Unlike RenameParameter, this does not include the base result.
			bool ret = false;
			foreach (UiElementSpec elementSpec in m_specItems)
				ret |= elementSpec.RenameRule(oldName, newName);

			return ret;
		}

		#endregion

		/// <summary>
		/// This function searches all items in the root specification for a picture
		/// folder spec whose name is the supplied name, or for a picture source spec.
		/// </summary>
		public PictureSourceSpec FindPictureSourceSpec(string name)
		{
			// Depth-first; the first match wins, and the name comparison ignores case under the
			// current culture.
			foreach (UiElementSpec elementSpec in m_specItems)
			{
				// See if it's a container and see if it THAT has the spec
				UiElementContainerSpec containerSpec = elementSpec as UiElementContainerSpec;
				if (containerSpec != null)
				{
					PictureSourceSpec pictureSpec = containerSpec.FindPictureSourceSpec(name);
					if (pictureSpec != null)
						return pictureSpec;

					// Containers are only searched, never matched by name themselves.
					continue;
				}

				// If it's not a container, see if it's a picture source
				PictureSourceSpec pictureSourceSpec = elementSpec as PictureSourceSpec;
				if (pictureSourceSpec != null && System.String.Equals(pictureSourceSpec.Name, name, StringComparison.CurrentCultureIgnoreCase))
					return pictureSourceSpec;
			}

			return null;
		}

		/// <summary>
		/// Traverse the items and return the form button names I have.  Ignore the supplied one.
		/// </summary>
		/// <param name="exclude">The item to exclude</param>
		/// <param name="names">The list of names to add to</param>
		public void GetFormButtonNames(FormButtonControlSpec exclude, ICollection<string> names)
		{
			foreach (UiElementSpec elementSpec in m_specItems)
			{
				// See if it's a container and see if it THAT has the spec
				UiElementContainerSpec containerSpec = elementSpec as UiElementContainerSpec;
				if (containerSpec != null)
				{
					containerSpec.GetFormButtonNames(exclude, names);
					continue;
				}

				// If it's not a container, see if it's a FormButtonControlSpec
				FormButtonControlSpec formButtonSpec = elementSpec as FormButtonControlSpec;
				// The exclusion uses reference equality. Null names are added as they are, and
				// duplicates are kept.
				if (formButtonSpec != null && formButtonSpec != exclude)
					names.Add(formButtonSpec.Name);
			}
		}

		/// <summary>
		/// Return true if we are hosting PropertyControlSpec's anywhere in our list of descendants.
		/// </summary>
		public bool HasPropertyControls
		{
			get
			{
				foreach (UiElementSpec elementSpec in m_specItems)
				{
					// See if it's a container and see if it THAT has the spec
					UiElementContainerSpec container = elementSpec as UiElementContainerSpec;
					if (container != null)
					{
						if (container.HasPropertyControls)
							return true;

						continue;
					}

					// If it's not a container, see if it's an iPropertyControlSpec
					if (elementSpec is iPropertyControlSpec)
						return true;
				}

				return false;
			}
		}

		/// <summary>
		/// Returns true if the form contains any form control "Apply" buttons.  These
		/// are buttons that typically apply changes immediately, without clicking OK.
		/// </summary>
		public bool HasRuleButtonWithApply
		{
			get
			{
				foreach (UiElementSpec elementSpec in m_specItems)
				{
					UiElementContainerSpec container = elementSpec as UiElementContainerSpec;
					if (container != null)
					{
						if (container.HasRuleButtonWithApply)
							return true;
						continue;
					}

					iLogicRuleControlSpec ruleSpec = elementSpec as iLogicRuleControlSpec;
					if (ruleSpec != null && ruleSpec.IsApplyButton)
						return true;
				}

				return false;
			}
		}

		/// <summary>
		/// Remove the given item from here or the first container in our descendants.
		/// </summary>
		/// <param name="specToRemove">The spec to remove</param>
		/// <returns></returns>
		public bool Remove(UiElementSpec specToRemove)
		{
			// Returning right after Remove keeps the enumeration from continuing over a list that
			// was just changed.
			foreach (UiElementSpec elementSpec in m_specItems)
			{
				// See if the spec the same as the one we have at this level.
				if (elementSpec == specToRemove)
					return m_specItems.Remove(specToRemove);

				// Else see if it's a container and if it has the spec
				UiElementContainerSpec container = elementSpec as UiElementContainerSpec;
				// Only the first occurrence in depth-first order is removed.
				if (container != null && container.Remove(specToRemove))
					return true;
			}

			return false;
		}

		/// <summary>
		/// Make sure all contained elements recursively have GUIDs.
		/// </summary>
		public void EnsureGuids()
		{
			foreach (UiElementSpec c in m_specItems)
			{
				// Each child gets a Guid before its own descendants, recursively.
				c.EnsureGuid();
				UiElementContainerSpec container = c as UiElementContainerSpec;
				if (container != null)
					container.EnsureGuids();
			}
		}

	}
}
