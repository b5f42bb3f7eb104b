namespace Autodesk.Miscellaneous
{
}

namespace Autodesk.iLogic.Runtime
{
	/// <summary>
	/// A point of the sheet's 2D space (database units).
	/// </summary>
	internal struct GPoint2d
	{
		public GPoint2d(double x, double y) : this()
		{
			X = x;
			Y = y;
		}

		public double X { get; private set; }
		public double Y { get; private set; }

		public GPoint2d Add(GVector2d vector)
		{
			return new GPoint2d(X + vector.X, Y + vector.Y);
		}
	}

	/// <summary>
	/// A displacement in the sheet's 2D space (database units).
	/// </summary>
	internal struct GVector2d
	{
		public GVector2d(double x, double y) : this()
		{
			X = x;
			Y = y;
		}

		public double X { get; private set; }
		public double Y { get; private set; }
	}
}
