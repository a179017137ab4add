using System;
using System.Drawing;
using System.Windows.Forms;
using Renvaren.UIElements.Themes;
using System.ComponentModel;
using System.ComponentModel.Design;
using Renvaren.UIElements.Design;

namespace Renvaren.UIElements
{
	/// <summary>
	/// Displays one page at the time. Pages are devided by screen width or height. 
	/// </summary>
	[Designer(typeof(UIPagePanelDesigner), typeof(IDesigner))]
	public class UIPagePanel : UIPanel
	{
		Orientation m_orientation;
		int m_selectedPageIndex;

		/// <summary>
		/// Creates and initializes the UIPagePanel.
		/// </summary>
		public UIPagePanel()
		{
			// The constructors page horizontally, snap to whole pages, and keep the scrollers
			// visible.
			AutoHideScrollers = false;
			SnapMode = ScrollSnapMode.SnapToPage;
			ScrollBarsVisibility = ScrollBars.Horizontal;
		}

		/// <summary>
		/// Creates and initializes the UIPagePanel.
		/// </summary>
		/// <param name="src">A UIPagePanel used to copy from</param>
		public UIPagePanel(UIScrollView src)
			: base(src)
		{
			AutoHideScrollers = false;
			SnapMode = ScrollSnapMode.SnapToPage;
			ScrollBarsVisibility = ScrollBars.Horizontal;
		}

		Orientation Orientation
		{
			get { return m_orientation; }
			set
			{
				if (m_orientation != value)
				{
					// The flag is set before the field changes so the following Rearrange treats
					// the panel as needing a full layout.
					SetFlags(ElementInternalFlags.RearrangePanel, true);
					m_orientation = value;
					if (Children.Count > 0)
					{
						foreach (UIElement ctrl in Children)
							SetDefaultChildBehavior(ctrl);
					}
					// Offsets along the old axis mean nothing along the new one, so the view is
					// reset to the origin without raising scroll events.
					SilentScrollPositionChange(Point.Empty);
					Rearrange();
				}
			}
		}

		/// <summary>
		///	Gets a value indicating the number of the child UIElement object in the collection.
		/// </summary>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		[Browsable(false)]
		public int PageCount { get { return Children.Count + (AllowNewPage ? 1 : 0); } }

		/// <summary>
		///	Gets or sets a value indicating the zero-based  index of the currently selected index.
		/// </summary>
		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		public int SelectedPageIndex
		{
			get { return m_selectedPageIndex; }
			set
			{
				if (value < 0)
					throw new ArgumentException("SelectedPageIndex must be 0 or higher.");
				if (value >= PageCount)
					throw new ArgumentException("SelectedPageIndex must be less then PageCount.");

				// This setter scrolls without animation. The range checks above use PageCount, so
				// the extra new page counts as a valid target.
				SelectPage(value, 0);
			}
		}

		int ScrollPosToIndex()
		{
			if (m_orientation == Orientation.Horizontal)
			{
				int width = ContentRectangle.Width;
				// A zero or negative content size happens before layout. Returning 0 here avoids a
				// division by zero.
				if (width <= 0)
					return 0;

				Point p = ScrollPosition;
				// Integer division rounds down, so a partly scrolled page counts as the one it
				// started from. For example, a width of 400 with X at 790 gives page 1.
				return p.X / width;
			}

			int height = ContentRectangle.Height;
			return ((height <= 0) ? 0 : ScrollPosition.Y / height);
		}

		bool AllowNewPage { get; set; }

		/// <summary>
		/// Changes the displayed page to the next page.
		/// </summary>
		/// <returns>true if next page exists, false if not.</returns>
		public bool ShowNextPage()
		{
			return AnimatePageExchange(1, 300);
		}

		/// <summary>
		/// Changes the displayed page to the next page.
		/// </summary>
		/// <param name="animationDelay">The delay of the animation.</param>
		/// <returns>true if next page exists, false if not.</returns>
		public bool ShowNextPage(int animationDelay)
		{
			return AnimatePageExchange(1, animationDelay);
		}

		/// <summary>
		/// Changes the displayed page to the previous page.
		/// </summary>
		/// <returns>true if previous page exists, false if not.</returns>
		public bool ShowPreviousPage()
		{
			return AnimatePageExchange(-1, 300);
		}

		/// <summary>
		/// Changes the displayed page to the previous page.
		/// </summary>
		/// <param name="animationDelay">The delay of the animation.</param>
		/// <returns>true if previous page exists, false if not.</returns>
		public bool ShowPreviousPage(int animationDelay)
		{
			return AnimatePageExchange(-1, animationDelay);
		}
		/// <summary>
		/// Changes the displayed page to the specified page.
		/// </summary>
		/// <param name="pageIndex">The zero-based page index</param>
		public bool ShowPage(int pageIndex)
		{
			// The offset is relative to the stored index. An out-of-range pageIndex therefore
			// makes AnimatePageExchange return false instead of throwing.
			int offset = pageIndex - SelectedPageIndex;
			return AnimatePageExchange(offset, 300);
		}

		/// <summary>
		/// Changes the displayed page to the specified page.
		/// </summary>
		/// <param name="pageIndex">The zero-based page index</param>
		/// <param name="animationDelay">The delay of the animation.</param>
		public bool ShowPage(int pageIndex, int animationDelay)
		{
			int offset = pageIndex - SelectedPageIndex;
			return AnimatePageExchange(offset, animationDelay);
		}

		void SelectPage(int pageIndex, int animationDelay)
		{
			int m_oldIndex = SelectedPageIndex;
			if (pageIndex == m_oldIndex)
				return;

			Point p = ScrollPosition;

			if (m_orientation == Orientation.Horizontal)
			{
				int width = ContentRectangle.Width;
				// The target offset is the page index times one content width. This matches the
				// child placement in GetElementArea and OnRearrange, so page 2 at width 400 lands
				// on X 800.
				p.X = pageIndex * width;
			}
			else
			{
				int height = ContentRectangle.Height;
				p.Y = pageIndex * height;
			}

			m_selectedPageIndex = pageIndex;
			SetScrollPosition(p, animationDelay);
		}

		bool AnimatePageExchange(int iMoveOffset, int animationDelay)
		{
			int oldIndex = SelectedPageIndex;
			int newIndex = oldIndex + iMoveOffset;

			// An offset of zero, or a target outside 0 to PageCount - 1, returns false without
			// scrolling. This is how ShowNextPage reports that there is no next page.
			if (newIndex < 0 || newIndex >= (PageCount) || oldIndex == newIndex)
				return false;

			// Auto-scrollers are hidden and the container is repainted before the scroll starts,
			// so the animation begins from a current frame.
			HideAutoScrollers();
			ElementContainer.Update();
			SelectPage(newIndex, animationDelay);
			return true;
		}

		/// <summary>
		/// Handles the touch Scroll event.
		/// </summary>
		/// <param name="e">Information about the event.</param>
		protected internal override void OnTouchScroll(UIScrollEventArgs e)
		{
			base.OnTouchScroll(e);

			if (e.Type == ScrollType.End || e.Type == ScrollType.EndNoMomentum)
			{
				int oldIndex = m_selectedPageIndex;
				// The stored index is recomputed from the scroll offset only once the gesture has
				// come to rest. SelectPage also writes the field when code selects a page.
				m_selectedPageIndex = ScrollPosToIndex();

				// The index can point past the children when AllowNewPage adds an extra empty
				// page, or when the offset lies beyond the laid-out content. Only a real child
				// gets focus.
				if (m_selectedPageIndex >= 0 && m_selectedPageIndex < Children.Count)
					Children[m_selectedPageIndex].Focus();

				// This event is raised whenever a scroll ends, even when the page did not change,
				// so oldIndex may equal the new index.
				OnSelectedPageIndexChanged(new SelectedIndexChangedEventArgs(m_selectedPageIndex, oldIndex , ChangeAction.None));
			}
		}

		/// <summary>
		/// Gets called by <see cref="ScrollProperty"/> property changed events.
		/// </summary>
		protected override void OnScrollPropertyChanged()
		{
			base.OnScrollPropertyChanged();
			// After any scroll property changes, the view is moved back to the stored page without
			// animation. The field is cleared first so SelectPage does not return early.
			int index = m_selectedPageIndex;
			m_selectedPageIndex = -1;
			SelectPage(index, 0);
		}

		internal override void SetDefaultChildBehavior(UIElement element)
		{
			element.SetLayoutBehavior(LayoutBehaviorRules.Sizeable);
		}

		internal override void InitChildLayout(UIElement element)
		{
			element.m_layout = ElementLayout.Empty;
		}

		internal protected override Rectangle GetElementArea(UIElement ctrl)
		{
			// Each child fills exactly one content rectangle, shifted by its index along the
			// paging axis. Elements that are not children get an empty area.
			int i = Children.IndexOf(ctrl);
			if (i >= 0)
			{
				Rectangle rect = ContentRectangle;
				if (Orientation == Orientation.Vertical)
					rect.Y += i * rect.Height;
				else
					rect.X += i * rect.Width;
				return rect;
			}

			return Rectangle.Empty;
		}

		internal override bool ChildPositionChanged(UIElement ctrl)
		{
			// A child can never move itself, because its position is fixed by its index.
			return false;
		}

		/// <summary>
		/// Rearange content childrens that fit within the content size.
		/// </summary>
		protected override Size OnRearrange(Size contentSize)
		{
			if (Children == null || Children.Count == 0)
				return Size.Empty;

			Rectangle rect = Rectangle.Empty;
			// The size that was passed in is replaced, so every page is exactly one content
			// rectangle, whatever the caller measured.
			contentSize = ContentRectangle.Size;
			rect.Size = contentSize;

			if (Orientation == Orientation.Vertical)
			{
				foreach (UIElement element in Children)
				{
					element.RecalculateBounds(rect);
					rect.Y += contentSize.Height;
				}

				// The total content length is one page per child, plus one page when AllowNewPage
				// is set. This is what lets the scroller reach the extra page.
				contentSize.Height = contentSize.Height * (Children.Count + (AllowNewPage ? 1 : 0));
			}
			else
			{
				foreach (UIElement element in Children)
				{
					element.RecalculateBounds(rect);
					rect.X += contentSize.Width;
				}

				contentSize.Width = contentSize.Width * (Children.Count + (AllowNewPage ? 1 : 0));
			}

			return contentSize;
		}

		/// <summary>
		/// Occurs when the value of the SelectedPageIndex property is changed.
		/// </summary>
		public event SelectedIndexChangedEventHandler SelectedPageIndexChanged;

		/// <summary>
		/// Raises the SelectedPageIndexChanged event.
		/// </summary>
		/// <param name="e">A SelectedIndexChangedEventArgs that contains the event data.</param>
		protected virtual void OnSelectedPageIndexChanged(SelectedIndexChangedEventArgs e)
		{
			if (SelectedPageIndexChanged != null)
				SelectedPageIndexChanged(this, e);
		}

		internal override void SetDefaultAppearance(UIElementAppearance p, UIStyle style)
		{
			base.SetDefaultAppearance(p, style);
			// The larger bottom padding is part of the default look applied to this panel.
			Padding = new Thickness(5, 5, 5, 12);
		}
	}
}
