using System;
using System.Drawing;
using System.Windows.Forms;
using Renvaren.UIElements.Controls;

namespace Renvaren.UIElements
{
	/// <summary>
	/// Provides data for various mouse events.
	/// </summary>
	public class UIMouseEventArgs : EventArgs
	{
		private MouseButtons m_button;
		internal UIElement m_element;

		private Point m_currentLocation;
		private Point m_mouseDownLocation;

		/// <summary>
		/// X equal to int.MaxValue marks the offset as not yet computed; it is filled lazily from
		/// ElementToContainer.
		/// </summary>
		private Point m_containerOffset;

		// uint to avoid errors when TickCount is near to 0x7FFFFFFF (int wraps around)
		private uint m_mouseDownTime;

		internal MouseFlags m_flags;

		/// <summary>
		/// Provides data for various mouse events
		/// </summary>
		public UIMouseEventArgs(UIElement element)
		{
			m_button = MouseButtons.None;
			m_element = element;
			m_containerOffset.X = int.MaxValue;

			// Cast to uint so tick counts stay increasing past int.MaxValue, letting elapsed times
			// be found by unsigned subtraction.
			m_mouseDownTime = (uint)Environment.TickCount;
		}
		/// <summary>
		/// Provides data for various mouse events.
		/// </summary>
		public UIMouseEventArgs(UIElement element, MouseEventArgs e)
		{
			m_element = element;
			m_containerOffset.X = int.MaxValue;

			m_mouseDownTime = (uint)Environment.TickCount;
			Set(e);

			// init MouseDownLocation
			m_mouseDownLocation = m_currentLocation;
		}
		/// <summary>
		/// Screen and Container add the container offset; Content uses scroll offset or
		/// ContentLocation; any other value returns the input unchanged.
		/// </summary>
		public Point Convert(Point elementPosition, CoordinateSystem type)
		{
			if (m_containerOffset.X == int.MaxValue)
			{
				m_containerOffset = m_element.ElementToContainer().Location;
			}

			switch (type)
			{
				case CoordinateSystem.Screen:
					{
						elementPosition.Offset(m_containerOffset.X, m_containerOffset.Y);
						return m_element.ElementContainer.PointToScreen(elementPosition);
					}
				case CoordinateSystem.Container:
					{
						elementPosition.Offset(m_containerOffset.X, m_containerOffset.Y);
						return elementPosition;
					}
				case CoordinateSystem.Content:
					{
						if (m_element is UIScrollView)
						{
							return ((UIScrollView)m_element).AddScrollOffset(elementPosition);
						}
						else
						{
							Point contentOrigin = m_element.ContentLocation;
							return new Point(elementPosition.X - contentOrigin.X, elementPosition.Y - contentOrigin.Y);
						}
					}
			}
			return elementPosition;
		}

		/// <summary>
		/// Gets which mouse button was pressed. 
		/// </summary>
		public MouseButtons Button
		{
			get
			{
				return m_button;
			}
		}

		/// <summary>
		/// Gets the tick count taken when these event data were created. This property is read-only.
		/// </summary>
		public uint MouseDownTickCount
		{
			get
			{
				return m_mouseDownTime;
			}
		}

		/// <summary>
		/// Gets the mouse down location. This property is read-only.
		/// </summary>
		public Point MouseDownLocation
		{
			get
			{
				if (m_containerOffset.X == int.MaxValue)
				{
					m_containerOffset = m_element.ElementToContainer().Location;
				}
				// Stored locations are container-relative; subtracting the offset gives element
				// coordinates, e.g. container (50,40) at offset (30,10) is (20,30).
				return new Point(m_mouseDownLocation.X - m_containerOffset.X, m_mouseDownLocation.Y - m_containerOffset.Y);
			}
		}
		/// <summary>
		/// Gets the location of where the event has occured.
		/// </summary>
		public Point Location
		{
			get
			{
				if (m_containerOffset.X == int.MaxValue)
				{
					m_containerOffset = m_element.ElementToContainer().Location;
				}
				return new Point(m_currentLocation.X - m_containerOffset.X, m_currentLocation.Y - m_containerOffset.Y);
			}
		}

		/// <summary>
		/// Gets the location of where the event has occured inside the content layer.
		/// </summary>
		public Point ContentLocation
		{
			get { return Convert(Location, CoordinateSystem.Content); }
		}

		/// <summary>
		/// Cancel mouse up event; mouse up event will be sent only after mouse up
		/// </summary>
		public bool UpEventCanceled
		{
			get { return (m_flags & MouseFlags.UpEventCanceled) != 0; }
			internal set
			{
				// The bit is cleared before being set again so false really turns it off.
				m_flags &= ~MouseFlags.UpEventCanceled;
				if (value)
					m_flags |= MouseFlags.UpEventCanceled;
			}
		}

		internal bool ClickCanceled
		{
			get { return (m_flags & MouseFlags.ClickCanceled) != 0; }
			set
			{
				m_flags &= ~MouseFlags.ClickCanceled;
				if (value)
					m_flags |= MouseFlags.ClickCanceled;
			}
		}

		// returns whether the mouse is in the element
		internal bool MouseInElement(UIElement element)
		{
			Point location = Location;
			// Any flag set, such as a cancelled click, means the mouse counts as outside even
			// inside the bounds.
			return m_flags == MouseFlags.None &&
				element == m_element &&
				location.X >= 0 && location.Y >= 0 &&
				location.X < m_element.Width && location.Y < m_element.Height;
		}

		internal void Set(MouseEventArgs e)
		{
			m_currentLocation.X = e.X;
			m_currentLocation.Y = e.Y;
			m_button = e.Button;
		}

		/// <summary>
		/// Replaces the cached offset with another element's offset while m_element stays
		/// unchanged, so locations are reported relative to that element.
		/// </summary>
		internal void Set(UIElement element)
		{
			if (element != m_element)
			{
				// also have to cache offset of element in container
				m_containerOffset = element.ElementToContainer().Location;
			}
		}

		internal void Set(UIElement element, bool bDownEvent)
		{
			if (element != m_element)
			{
				// When moving away without a down event, the old element gets a cancelled mouse-up
				// so it can drop its pressed state without firing a click.
				if (m_element != null && !bDownEvent)
				{
					m_flags |= MouseFlags.ClickCanceled | MouseFlags.UpEventCanceled;
					m_element.OnMouseUp(this);
				}
				m_element = element;
				// The flags are cleared for the new element so cancellation from the old one does
				// not carry over.
				m_flags &= ~(MouseFlags.ClickCanceled | MouseFlags.UpEventCanceled);

				// The offset is marked invalid because it belonged to the previous element.
				m_containerOffset.X = int.MaxValue;

				if (element is UIScrollView)
				{
					// Scroll views set their own touch sensitivity as the gesture threshold for
					// the whole drag.
					UIElementControl.MouseGesture.MoveTreshold = ((UIScrollView)element).TouchScrollSensitivity;
				}
			}
		}

		// has to complete UIMouseEventArgs info BEFORE calling this method
		internal void SetNewActiveElement(UIElement newEvent)
		{
			// Location and button must already be set, because the new element gets OnMouseDown at
			// once.
			UIElement oldEvent = m_element;
			if (newEvent != oldEvent)
			{
				Set(newEvent, false);
				newEvent.OnMouseDown(this);
				// The container is repainted right away so the new pressed state shows during the
				// drag.
				newEvent.ElementContainer.Update();
			}
		}

		/// <summary>
		/// Check whether there was any waiting gesture motion message and returns motion direction.
		/// </summary>
		/// <returns>
		/// GestureDirection.LeftToRight if Left to Right motion was detected<br/>
		/// GestureDirection.RightToLeft if Right to Left motion was detected<br/>
		/// GestureDirection.UpToDown if Up to Down motion was detected<br/>
		/// GestureDirection.DownToUp if Down to Up motion was detected<br/>
		/// GestureDirection.None if no motion was detected<br/>
		/// </returns>
		public GestureDirection HasTouchMove
		{
			get { return UIElementControl.MouseGesture.HasTouchMove; }
		}
	}
}
