namespace Autodesk.iLogic.UiBuilderCore.Data
{
	/// <summary>
	/// Class that represents a picture that can be converted to a PictureControlSpec.
	///
	/// A UI spec with only PictureSourceSpec's in it is the intermediate form of a
	/// PictureFolderSpec about to be converted to PictureControlSpec's.
	/// </summary>
	public class PictureSourceSpec : UiElementSpec
	{
		public BitmapSerializable Bitmap { get; set; }
		public PictureSourceSpec()
		{
			Bitmap = new BitmapSerializable();
		}
		public PictureSourceSpec(PictureControlSpec pcs)
		{
			Name = pcs.Name;
			// This shares the same BitmapSerializable instance, so changes to one show up in the
			// other.
			Bitmap = pcs.Image;
		}
	}
}
