using System;
using System.Drawing;
using System.Windows.Forms;
using Renvaren.UIElements.Internals;

namespace Renvaren.UIElements
{
	/// <summary>
	/// Arguments for scroll event handler.
	/// </summary>
	public class UIScrollEventArgs : EventArgs
	{
		private ScrollType m_type;
		private Point m_oldPos;
		private Point m_newPos;
		/// <summary>
		/// Constructor
		/// </summary>
		/// <param name="type">The scroll type.</param>
		/// <param name="oldPos">The scroll position before the scroll event.</param>
		/// <param name="newPos">The scroll position after the scroll event.</param>
		public UIScrollEventArgs(ScrollType type, Point oldPos, Point newPos)
		{
			this.m_type = type;
			this.m_oldPos = oldPos;
			this.m_newPos = newPos;
		}

		/// <summary>
		/// Lets the same instance be reused for several events instead of creating new arguments
		/// each time.
		/// </summary>
		internal void Set(ScrollType type, Point oldPos, Point newPos)
		{
			this.m_type = type;
			this.m_oldPos = oldPos;
			this.m_newPos = newPos;
		}

		/// <summary>
		/// Gets scroll type.
		/// </summary>
		public ScrollType Type
		{
			get { return m_type; }
		}

		/// <summary>
		/// Gets the Scroll Position before the Scroll Event.
		/// </summary>
		public Point OldScrollPosition
		{
			get { return m_oldPos; }
		}

		/// <summary>
		/// Gets the Scroll Position after the Scroll Event.
		/// </summary>
		public Point NewScrollPosition
		{
			get { return m_newPos; }
		}
	}
}
