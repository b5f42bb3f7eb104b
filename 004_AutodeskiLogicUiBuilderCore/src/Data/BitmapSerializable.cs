using System.ComponentModel;
using System.Drawing;
using System.IO;
using System.Xml.Serialization;

namespace Autodesk.iLogic.UiBuilderCore.Data
{
	/// <summary>
	/// Class that encapsulates a Microsoft Windows bitmap image and allows for
	/// lazy loading of the image.  The property BitmapByteArray can be used to
	/// set and retrieve the stored bitmap as an array of bytes.
	/// </summary>
	public class BitmapSerializable
	{
		/// <summary>
		/// Gets or sets the graphic file name.
		/// </summary>
		/// <value>The graphic file name.</value>
		public string FileName { get; set; }

		/// <summary>
		/// The Bitmap is not written directly; BitmapByteArray carries the image through XML.
		/// </summary>
		[XmlIgnore]
		public Bitmap Bitmap { get; set; }

		public byte[] BitmapByteArray
		{
			get
			{
				// safety net, when no image is loaded
				if (this.Bitmap == null)
					return new byte[] { };

				TypeConverter tc = TypeDescriptor.GetConverter(typeof(Bitmap));
				// The Bitmap type converter yields the image's encoded bytes.
				return (byte[])tc.ConvertTo(Bitmap, typeof(byte[]));
			}
			set
			{
				// Null or empty input clears the image, matching the empty array the getter
				// returns when there is no image.
				if (value == null || value.Length == 0)
				{
					this.Bitmap = null;
					return;
				}

				// The stream is not disposed here, and GDI+ requires the source stream to stay
				// open for the Bitmap's lifetime.
				this.Bitmap = new Bitmap(new MemoryStream(value));
			}
		}
	}
}
