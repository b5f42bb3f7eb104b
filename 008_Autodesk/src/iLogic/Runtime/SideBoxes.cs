using System;
using System.Collections.Generic;
using Inventor;

namespace Autodesk.iLogic.Runtime
{
	/// <summary>
	/// The items at a sheet's right and top edges, taken before the sheet changes size: an item whose
	/// box reaches to within epsilon of the right (top) edge keeps its distance to that edge when
	/// MoveToNewEdge is called after the resize. The sheet's origin is its lower left corner.
	/// </summary>
	internal class SideBoxes
	{
		private readonly Sheet m_sheet;
		private readonly double m_oldWidth;
		private readonly double m_oldHeight;
		private readonly List<KeyValuePair<IMovable, Justifications>> m_items = new List<KeyValuePair<IMovable, Justifications>>();

		public SideBoxes(Sheet sheet, double epsilon)
		{
			m_sheet = sheet;
			m_oldWidth = sheet.Width;
			m_oldHeight = sheet.Height;
			foreach (DrawingView view in sheet.DrawingViews)
				AddIfOnEdge(new PlacedItem(() => view.Position, p => view.Position = p), view.Width, view.Height, epsilon);
			foreach (SketchedSymbol symbol in sheet.SketchedSymbols)
				AddIfOnEdge(new PlacedItem(() => symbol.Position, p => symbol.Position = p), symbol.Width, symbol.Height, epsilon);
		}

		private void AddIfOnEdge(PlacedItem item, double width, double height, double epsilon)
		{
			Point2d centre = item.Get();
			if (m_oldWidth - (centre.X + width / 2) <= epsilon)
				m_items.Add(new KeyValuePair<IMovable, Justifications>(item, Justifications.OnRight));
			if (m_oldHeight - (centre.Y + height / 2) <= epsilon)
				m_items.Add(new KeyValuePair<IMovable, Justifications>(item, Justifications.OnTop));
		}

		/// <summary>
		/// Moves the edge items by the change of the sheet's width (right) or height (top).
		/// </summary>
		public void MoveToNewEdge(InventorServerObject app)
		{
			GVector2d toRight = new GVector2d(m_sheet.Width - m_oldWidth, 0);
			GVector2d toTop = new GVector2d(0, m_sheet.Height - m_oldHeight);
			foreach (KeyValuePair<IMovable, Justifications> item in m_items)
				item.Key.TranslateBy(item.Value == Justifications.OnRight ? toRight : toTop, app);
		}

		/// <summary>
		/// An item placed on the sheet by its position.
		/// </summary>
		private class PlacedItem : IMovable
		{
			public readonly Func<Point2d> Get;
			private readonly Action<Point2d> m_set;

			public PlacedItem(Func<Point2d> get, Action<Point2d> set)
			{
				Get = get;
				m_set = set;
			}

			public void TranslateBy(GVector2d vector, InventorServerObject app)
			{
				GPoint2d moved = new GPoint2d(Get().X, Get().Y).Add(vector);
				m_set(app.TransientGeometry.CreatePoint2d(moved.X, moved.Y));
			}
		}
	}
}
