using System;
using System.Collections.Generic;
using System.Drawing;
using System.Threading;

namespace Renvaren.UIElements.Internals
{
	/// <summary>
	/// Scrolls one or more scroll views (rollers) to their targets together over a given time,
	/// repainting each step; DoAnimation returns when all have arrived.
	/// </summary>
	internal class ScrollAnimationHelper
	{
		class Item { public UIScrollView View; public UIRoller Roller; public Point Start, End; public int Selection; }

		readonly uint m_duration;
		readonly List<Item> m_items = new List<Item>();

		public ScrollAnimationHelper(uint duration) { m_duration = duration; }

		public void AnimateElement(UIScrollView view, Point target)
		{
			m_items.Add(new Item { View = view, Start = view.ScrollPosition, End = target, Selection = -1 });
		}

		/// <summary>Rolls from the old selected item to the new one (forward on a looping roller).</summary>
		public void AnimateElement(UIRoller roller, int oldSelection, int newSelection)
		{
			int h = roller.CellSize.Height, end = h * newSelection;
			if (roller.CanScrollInLoop() && newSelection < oldSelection)
				end = h * (roller.DataObjectCount + newSelection);
			roller.SilentScrollPositionChange(new Point(0, h * oldSelection));
			m_items.Add(new Item { View = roller, Roller = roller, Start = new Point(0, h * oldSelection), End = new Point(0, end), Selection = newSelection });
		}

		public void DoAnimation()
		{
			int start = Environment.TickCount;
			for (bool last = false; !last; )
			{
				int t = Environment.TickCount - start;
				last = t >= m_duration;
				foreach (Item i in m_items)
				{
					float f = last ? 1f : (float)t / m_duration;
					i.View.SilentScrollPositionChange(new Point(i.Start.X + (int)((i.End.X - i.Start.X) * f), i.Start.Y + (int)((i.End.Y - i.Start.Y) * f)));
					if (i.View.ElementContainer != null)
						i.View.ElementContainer.Update();
				}
				if (!last)
					Thread.Sleep(15);
			}
			foreach (Item i in m_items)
			{
				if (i.Roller != null)
					i.Roller.Select(i.Selection, false, 0);
				else
					i.View.ScrollPosition = i.End;
			}
		}
	}
}
