/*
 * Implements a button bar that can be dragged: mouse movement sets m_scrollPos to the drag
 * distance along the orientation, and on release FinishScroll moves m_firstVisible by whole items
 * and animates what remains back to zero. Selection changes raise OnSelectedIndexChanging, which
 * can cancel them, before m_selectedIndex is set and OnSelectedIndexChanged is raised. Only the
 * selected item is drawn checked. The animations run synchronously, spinning on
 * Environment.TickCount and repainting with Update at each step.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using Renvaren.UIElements.Themes;
using Renvaren.UIElements.Effects;

namespace Renvaren.UIElements
{
	class UIToolBar : UIBaseButtonBar
	{
		public UIToolBar()
		{
			m_separatorThickness = 0;
			m_textImageRelation = TextImageRelation.ImageAboveText;
			m_layout.HorizontalAlignment = HAlignment.Stretch;
		}

		public int ButtonSize
		{
			get { return m_buttonSize; }
			set
			{
				if (m_buttonSize != value)
				{
					m_buttonSize = value;
					Rearrange();
				}
			}
		}

		protected override void DrawItem(UIPaintEventArgs e, int index, UIBarItem item, Rectangle rect, bool bChecked)
		{
			// The checked look follows the selected index and ignores the bChecked value passed
			// in.
			base.DrawItem(e, index, item, rect, index == m_selectedIndex);
		}

		/// <summary>
		///		Select specified item and optionally animates scroll. Note: returns <see langword="true"/> only if the selection has been changed.
		/// </summary>
		/// <param name="index">Selected index.</param>
		/// <param name="animationDelay">Scroll animation delay</param>
		/// <returns>Returns <see langword="true"/> only if the selection has been changed.</returns>
		public bool Select(int index, uint animationDelay)
		{
			// With no items the index clamps first to 0, then to -1.
			if (index < 0)
				index = 0;
			if (index >= Items.Count)
				index = Items.Count -1;

			// Reselecting the current item while the bar is dragged only returns the scroll to
			// zero and reports no change.
			if (m_selectedIndex == index && m_scrollPos != 0)
			{
				if (animationDelay > 0)
				{
					AnimateScroll(index, animationDelay);
				}
				else
				{
					m_scrollPos = 0;
					InvalidateContent();
				}
			}
			else if (m_selectedIndex != index)
			{
				SelectedIndexChangingEventArgs ea = new SelectedIndexChangingEventArgs(index, m_selectedIndex, ChangeAction.None);
				OnSelectedIndexChanging(ea);
				if (!ea.Cancel)
				{
					if (animationDelay > 0)
						AnimateScroll(index, animationDelay);

					m_scrollPos = 0;
					m_selectedIndex = index;
					OnSelectedIndexChanged(EventArgs.Empty);
					Invalidate();
					return true;
				}
			}
			return false;
		}

		/// <summary>
		/// Pressing shows the button as checked; releasing unchecks it and selects it, unless the
		/// changing event cancels the selection.
		/// </summary>
		internal override void OnItemChecked(UIMouseEventArgs e, UIBarItem button, bool bMouseDown)
		{
			if (bMouseDown)
			{
				button.Check = true;
			}
			else
			{
				int newSel = Items.IndexOf(button);
				button.Check = false;
				if (newSel != m_selectedIndex)
				{
					SelectedIndexChangingEventArgs ea = new SelectedIndexChangingEventArgs(newSel, m_selectedIndex, ChangeAction.None);
					OnSelectedIndexChanging(ea);
					if (!ea.Cancel)
					{
						m_selectedIndex = newSel;
						OnSelectedIndexChanged(EventArgs.Empty);
					}
				}
			}
		}

		protected internal override  void OnMouseDown(UIMouseEventArgs e)
		{
			int iItem = GetItemAtPoint(e.ContentLocation);
			m_activeItem = (iItem >= 0 && Items[iItem].Enabled) ? Items[iItem] : null;
			if (m_activeItem != null)
			{
				OnItemChecked(e, m_activeItem, true);
				Invalidate(m_activeItem);
				Update();
			}
			base.OnMouseDown (e);
		}

		protected internal override  void OnMouseMove(UIMouseEventArgs e)
		{
			// The scroll offset is the drag distance since mouse down, along the bar's
			// orientation.
			int delta = 0;
			if (m_orientation == Orientation.Horizontal)
				delta = e.Location.X - e.MouseDownLocation.X;
			else
				delta = e.Location.Y - e.MouseDownLocation.Y;
			
			if (m_scrollPos != delta)
			{
				m_scrollPos = delta;
				Invalidate();
			}
		}

		protected internal override  void OnMouseUp(UIMouseEventArgs e)
		{
			// After a drag the release ends the scroll and is not passed to the base handler as a
			// click.
			if (m_scrollPos != 0)
			{
				FinishScroll();
			}
			else
				base.OnMouseUp (e);
		}
		/// <summary>
		/// Converts the drag into whole items; scrollPos 50 with spacing 4 and earlier items of
		/// size 30 gives 50 - 34 = 16, then -18, so two items back and -18 left to animate away.
		/// </summary>
		private void FinishScroll()
		{
			if (m_scrollPos > 0)
			{
				if (m_firstVisible > 0)
				{
					while (m_firstVisible > 0 && m_scrollPos > 0)
						m_scrollPos -= m_buttonSpacing + Items[--m_firstVisible].m_size;
				}
			}
			else if (m_scrollPos < 0)
			{
				int iCount = Items.Count;
				while (m_firstVisible < iCount && m_scrollPos < 0)
					m_scrollPos += m_buttonSpacing + Items[m_firstVisible++].m_size;
			}
			ScrollToFirstItem();
		}
		private void ScrollToFirstItem()
		{
			if (m_scrollPos != 0)
			{
				// The snap always takes 300 ms of ticks; the position is oldPos plus the eased
				// elapsed time times relCoef, where relCoef uses the eased full duration.
				uint animationTime = 300;
				if (m_firstVisible < 0)
					m_firstVisible = 0;

				IEffectMath t = new PositiveCubicFunc();

				// move page to FirstVisibleItem and invalidate rectangle
				uint startTicks = (uint)Environment.TickCount;
				uint maxTicks = (uint)(startTicks + animationTime);
				int oldPos = m_scrollPos;
				int relPos = 0;
				animationTime = (uint)t.Function(animationTime);
				double relCoef = (double)(relPos - oldPos) / (double)(animationTime);
				uint curTicks;
				while (maxTicks > (curTicks = (uint)Environment.TickCount))
				{
					int timeout = (int)t.Function(curTicks - startTicks); 
					int newPos = (int)(oldPos + (int)(timeout * relCoef));
					if (newPos != m_scrollPos)
					{
						m_scrollPos = newPos;
						InvalidateContent();
						Update();
					}
				}
				// The loop can end before the last frame, so the position is forced to zero.
				if (m_scrollPos != 0)
				{
					m_scrollPos = 0;
					InvalidateContent();
				}
			}
		}

		private void AnimateScroll(int newSel, uint animationTime)
		{
			if (animationTime > 0)
			{
				if (newSel < 0)
					newSel = 0;
				else if (newSel >= Items.Count)
					newSel = Items.Count - 1;

				// Returns only when the bar has no items.
				if (newSel < 0) return;
				IEffectMath t = new PositiveCubicFunc();

				int newPos = 0;
				int tick = 0;
				uint startTicks = (uint)Environment.TickCount;
				uint maxTicks = (uint)(startTicks + animationTime);
				int oldPos = m_scrollPos;
				animationTime = (uint)t.Function(animationTime);
				// The step factor is scaled by the eased total time, so the position moves from
				// oldPos towards zero over the delay.
				double relCoef = (double)(newPos - oldPos) / (double)(animationTime);
				uint curTicks;
				while (maxTicks > (curTicks = (uint)Environment.TickCount))
				{
					tick = (int)t.Function(curTicks - startTicks); 
					newPos = oldPos + (int)(tick * relCoef);                  
					if (newPos != m_scrollPos)
					{
						m_scrollPos = newPos;
						InvalidateContent();
						Update();
					}
				}
			}

			// The scroll position ends at zero whether or not an animation ran.
			m_scrollPos = 0;
		}

		internal override void SetDefaultAppearance(UIElementAppearance p, UIStyle style)
		{
			UIThemeStyle st = style.Colors;
			p.SetControlApparence(st, 1, true);
			// Sets default colours and a small Tahoma font, then adds an ItemTemplate style with a
			// disabled text colour and a bold font for pressed items.
			p.SetText(ElementState.Normal, new Font("Tahoma", 6, FontStyle.Regular), st.Text);

			style = style.AddElementStyle("ItemTemplate");
			if (style != null)
			{
				UIElementAppearance a = style.UIBaseAppearance;
				a.SetForeColor(ElementState.Disabled, st.DisabledText);
				a.SetText(ElementState.Pressed, new Font("Tahoma", 6, FontStyle.Bold), st.Text);
			}
		}
	}
};
