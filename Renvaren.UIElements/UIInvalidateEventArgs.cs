/*
 * Event data carrying the rectangle to invalidate; the rectangle is set at construction and is
 * read-only.
 */
using System;
using System.Drawing;

namespace Renvaren.UIElements
{

	/// <summary>
	/// UIInvalidatedEvent
	/// </summary>
	public class UIInvalidateEventArgs : EventArgs
	{
		private readonly Rectangle m_invalidRect;

		public UIInvalidateEventArgs(Rectangle invalidRect)
		{
			m_invalidRect = invalidRect;
		}

		public Rectangle InvalidRect => m_invalidRect;
	}
}
