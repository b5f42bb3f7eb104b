using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Xml.Serialization;

namespace Autodesk.iLogic.UiBuilderCore.Storage
{
	/// <summary>
	/// Represents the state of a form at runtime.  This class stores this data in
	/// its member variables and saves and restores from a storage mechanism (an
	/// XML file on disk, in the current implementation).
	/// </summary>
	public partial class FormStatePersist
	{
		/// <summary>
		/// Return true if any list changed compared to the original.
		/// </summary>
		protected bool AnyListChanged(FormStatePersist original)
		{
			// Short-circuits at the first list that differs, so later lists are not compared.
			return ListChanged(SplitterLocations, original.SplitterLocations) ||
				ListChanged(GroupExpansionStateList, original.GroupExpansionStateList) ||
				ListChanged(TabGroupSelectedPageList, original.TabGroupSelectedPageList);
		}

		public FormStatePersist() { }

		#region Save and Restore methods

		// These methods convert the class to XML, and XML back to the class.
		// They're based on the XMLSerializer class, which converts
		// a class to XML and an XML file to a class.

		private static readonly Type[] typesForXml = new Type[]
		{
			typeof(SplitterLocation),
			typeof(GroupExpansionState),
			typeof(TabGroupSelectedPage),
			typeof(DipToPixelConversion)
		};

		/// <summary>
		/// Save the form state to disk in the supplied file.
		/// </summary>
		/// <param name="fileName">The file name</param>
		public void SaveToFile(string fileName)
		{
			try
			{
				// The extra types let XmlSerializer handle the list elements and conversion
				// factors; deserializing needs the same array to read what was written.
				XmlSerializer ser = new XmlSerializer(this.GetType(), typesForXml);
				// Serialization or access failures are swallowed, so a failed save leaves no
				// signal to the caller, and the file may be left partly written.
				using (System.IO.StreamWriter wr = new System.IO.StreamWriter(fileName))
					ser.Serialize(wr, this);
			}
			catch (InvalidOperationException)
			{
			}
			catch (UnauthorizedAccessException)
			{
			}
		}

		/// <summary>
		/// Save the form state to an array of bytes.
		/// </summary>
		/// <returns>An array of bytes representing the file contents</returns>
		public byte[] SaveToByteArray()
		{
			try
			{
				XmlSerializer ser = new XmlSerializer(this.GetType(), typesForXml);
				using (System.IO.MemoryStream ms = new System.IO.MemoryStream())
				{
					// No encoding is given, so the bytes are XmlSerializer's default UTF-8 output.
					ser.Serialize(ms, this);
					return ms.ToArray();
				}
			}
			catch (InvalidOperationException)
			{
				// On a serialization failure the result is an empty array rather than null.
				return new byte[] { };
			}
		}

		/// <summary>
		/// Restore the form state from the supplied file.
		/// </summary>
		/// <param name="fileName">The file name</param>
		public static FormStatePersist RestoreFromFile(string fileName)
		{
			// Unlike RestoreFromByteArray, this catches nothing, so a missing file or bad XML
			// throws to the caller.
			XmlSerializer ser = new XmlSerializer(typeof(FormStatePersist), typesForXml);
			using (System.IO.StreamReader rdr = new System.IO.StreamReader(fileName))
				return (FormStatePersist)ser.Deserialize(rdr);
		}

		/// <summary>
		/// Restore the form state from the supplied array of bytes.
		/// </summary>
		/// <param name="bytes">The array of bytes</param>
		public static FormStatePersist RestoreFromByteArray(byte[] bytes)
		{
			try
			{
				XmlSerializer ser = new XmlSerializer(typeof(FormStatePersist), typesForXml);
				using (System.IO.MemoryStream ms = new System.IO.MemoryStream(bytes))
					return (FormStatePersist)ser.Deserialize(ms);
			}
			catch (InvalidOperationException)
			{
				// Malformed bytes yield a default instance whose lists are null and whose Size is
				// empty, so IsValid is false when Location is also zero.
				return new FormStatePersist();
			}
		}

		#endregion

		#region Properties

		/// <summary>
		/// Get/set the size to return the form to on restart.
		/// </summary>
		public Size Size { get; set; }

		/// <summary>
		/// Get/set the location to return the form to on restart.
		/// </summary>
		public Point Location { get; set; }

		/// <summary>
		/// Get/set the DIP-to-pixel conversion factors at the time the
		/// form state was last saved.
		/// </summary>
		public DipToPixelConversion DipToPixelConversionFactors { get; set; }

		/// <summary>
		/// Get/set a list of splitter locations to return the splitters
		/// to on restart.
		/// </summary>
		public List<SplitterLocation> SplitterLocations { get; set; }

		/// <summary>
		/// Get/set a list of group states to return the groups to on restart.
		/// </summary>
		public List<GroupExpansionState> GroupExpansionStateList { get; set; }

		/// <summary>
		/// Get/set a list of selected pages in group-tab controls.
		/// </summary>
		public List<TabGroupSelectedPage> TabGroupSelectedPageList { get; set; }

		public bool IsValid
		{
			get
			{
				// Invalid only when both the size is unusable and the location is the origin; a
				// zero size with a saved non-zero location still counts as valid.
				if (!SizeIsValid && (Location.X == 0 && Location.Y == 0))
					return false;

				return true;
			}
		}
		/// <summary>
		/// Both dimensions must be positive; InvalidateSize makes this false.
		/// </summary>
		public bool SizeIsValid { get { return Size.Width > 0 && Size.Height > 0; } }
		#endregion

		#region Size and Location

		/// <summary>
		/// Call this when the size saved to disk is no longer valid.
		/// For example, if the DPI turns on, then the size of UI elements is
		/// no longer valid.
		/// </summary>
		public void InvalidateSize() { Size = new Size(0, 0); }

		#endregion

	}

	public class SplitterLocation : System.IEquatable<SplitterLocation>
	{
		public string Name { get; set; }
		public Point Location { get; set; }
		public SplitterLocation CopyAndTransform(Func<Point, Point> transform)
		{
			// Returns a new instance so the original location stays unchanged; only Location goes
			// through the transform.
			return new SplitterLocation { Name = Name, Location = transform(Location) };
		}
		public bool Equals(SplitterLocation other)
		{
			// Point compares by value, so equality needs an identical name and identical
			// coordinates.
			return other != null && Name == other.Name && Location == other.Location;
		}
		public bool EqualTo(SplitterLocation other)
		{
			return Equals(other);
		}

	}

	public class GroupExpansionState : System.IEquatable<GroupExpansionState>
	{
		public string Name { get; set; }
		public bool Expanded { get; set; }
		public bool Equals(GroupExpansionState other)
		{
			return other != null && Name == other.Name && Expanded == other.Expanded;
		}
	}

	public class TabGroupSelectedPage : System.IEquatable<TabGroupSelectedPage>
	{
		public string Name { get; set; }
		public int SelectedIndex { get; set; }
		public bool Equals(TabGroupSelectedPage other)
		{
			return other != null && Name == other.Name && SelectedIndex == other.SelectedIndex;
		}
	}

	public class DipToPixelConversion
	{
		public DipToPixelConversion() { }
		/// <summary>
		/// The array must hold at least two entries: index 0 is width and index 1 is height, the
		/// order GetFactors returns.
		/// </summary>
		public DipToPixelConversion(double[] factors)
		{
			WidthFactor = factors[0];
			HeightFactor = factors[1];
		}
		public double[] GetFactors() { return new[] { WidthFactor, HeightFactor }; }
		public double WidthFactor { get; set; }
		public double HeightFactor { get; set; }
	}
}
