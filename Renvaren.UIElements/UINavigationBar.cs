/*
 * Shows a horizontal or vertical strip of items between two arrow buttons, either centring the
 * selected item (alone, with its direct neighbours, or with all items) or listing items from a
 * first-visible index. OnLayoutUpdated measures each item and stores a running position, and
 * GetBounds, OnPaint and GetItemAtPoint turn those positions into rectangles through
 * m_originOffset, which OnPaint recomputes at every paint and the other two reuse. A press on an
 * arrow captures that button; a drag instead moves m_scrollPos, and on release ScrollToSelection
 * turns the drag distance into a new selection. Arrow images are held as RoundCornerCache indexes,
 * released by ResetTriangleBmp whenever size, colour, visibility or orientation changes, and
 * rebuilt lazily by the next paint.
 */
#region Using directives

using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;

using Renvaren.UIElements.Internals;
using Renvaren.Drawing;
using Renvaren.UIElements.Design;
using Renvaren.UIElements.Themes;
using Renvaren.UIElements.Effects;

#endregion

namespace Renvaren.UIElements
{
	internal class UINavigationBar : UIBaseButtonBar
	{
		#region Class members
		private UIButton m_leftNavigationButton;
		private UIButton m_rightNavigationButton;
		/// <summary>
		/// Cache indexes of the arrow bitmaps; 0 means none is held, and in vertical orientation
		/// the "left" fields hold the up arrow and the "right" fields the down arrow.
		/// </summary>
		private short m_leftTriangelIndex;
		private short m_rightTriangelIndex;
		private short m_leftDisabledTriangelIndex;
		private short m_rightDisabledTriangelIndex;
		/// <summary>
		/// Arrow button hit by the current press, or null when the press was elsewhere;
		/// OnMouseMove, OnMouseUp and OnClick route input to it while it is set.
		/// </summary>
		private UIButton m_navigationButton;

		/// <summary>
		/// Thickness of each arrow strip along the bar's axis; OnPaint and GetItemAtPoint reserve
		/// the larger of this and m_triangleSize.
		/// </summary>
		private int m_navigationButtonSize = 25;
		/// <summary>
		/// Transparent means CreateArrows falls back to the foreground colour of ActualDrawObjects.
		/// </summary>
		private Color m_triangleColor = Color.Transparent;
		private bool m_showTriangle = true;
		private int m_triangleSize = 15;
		private NavigationMode m_navigationMode = NavigationMode.CenteredOneItem;
		#endregion

		#region Constructors & initialization
		
		/// <summary>
		/// No separators and 5 pixels between items; both enter the running positions computed in
		/// OnLayoutUpdated.
		/// </summary>
		public UINavigationBar()
		{			
			m_separatorThickness = 0;
			m_buttonSpacing=5;
		}
		#endregion

		#region Clean up
		/// <summary>
		/// Disposes the arrow buttons and then drops the cached arrow bitmaps before the base
		/// cleanup.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if (m_rightNavigationButton != null)
			{
				m_rightNavigationButton.Dispose();
				m_rightNavigationButton = null;
			}
			if (m_leftNavigationButton != null)
			{
				m_leftNavigationButton.Dispose();
				m_leftNavigationButton = null;
			}
			ResetTriangleBmp();
			
			base.Dispose(disposing);
		}
		#endregion
		#region Public Members
		/// <summary>
		/// Created on first read with a transparent background and registered as this bar's
		/// template, so code that must not create the button checks m_leftNavigationButton instead
		/// of this property.
		/// </summary>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		[Category("Items")]
		[TypeConverter(typeof(UIButtonConverter))]
		public UIButton LeftNavigationButton
		{
			get
			{
				if (m_leftNavigationButton == null)
				{
					m_leftNavigationButton = new UIButton();
					m_leftNavigationButton.SetTransparentBackground();
					m_leftNavigationButton.RegisterAsTemplate(this);
				}
				return m_leftNavigationButton; 
			}
		}
		[Category("Items")]
		[TypeConverter(typeof(UIButtonConverter))]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		public UIButton RightNavigationButton
		{
			get
			{
				if (m_rightNavigationButton == null)
				{
					m_rightNavigationButton = new UIButton();
					m_rightNavigationButton.SetTransparentBackground();
					m_rightNavigationButton.RegisterAsTemplate(this);
				}
				return m_rightNavigationButton; 
			}
		}
		/// <summary>
		/// Like the other layout setters, this rearranges only when the value really changes.
		/// </summary>
		public int NavigationButtonSize
		{
			get { return m_navigationButtonSize; }
			set
			{
				if (m_navigationButtonSize != value)
				{
					m_navigationButtonSize = value;
					Rearrange();
				}
			}
		}
		public Color TriangleColor
		{
			get { return m_triangleColor; }
			set
			{
				// Empty is normalised to Transparent so both mean "use the foreground colour".
				if (value.IsEmpty)
					value = Color.Transparent;
				if (value != m_triangleColor)
				{
					m_triangleColor = value;
					// Dropping the cached arrows is enough; OnPaint rebuilds them in the new
					// colour because the left index is back at 0.
					ResetTriangleBmp();
					if (Parent != null)
						Parent.Invalidate();
				}
			}
		}
		
		public bool ShowTriangle
		{
			get { return m_showTriangle; }
			set
			{
				if (value != m_showTriangle)
				{
					// Turning the triangles off releases the images; turning them on again lets
					// the next paint recreate them.
					m_showTriangle = value;
					ResetTriangleBmp();
					InvalidateContent();
				}
			}
		}
		public int TriangleSize
		{
			get { return m_triangleSize; }
			set
			{
				if (m_triangleSize != value)
				{
					m_triangleSize = value;
					ResetTriangleBmp();
					Rearrange();
				}
			}
		}
		public NavigationMode NavigationMode
		{
			get { return m_navigationMode; }
			set
			{
				if (m_navigationMode != value)
				{
					m_navigationMode = value;
					// Only List mode hides arrows (Rearrange sets their visibility by overflow
					// there), so leaving it forces both back to visible.
					if (value != NavigationMode.List) { LeftNavigationButton.Visible = true; RightNavigationButton.Visible = true; }
					Rearrange();
				}
			}
		}

		/// <summary>
		/// A value of 0 or less makes OnLayoutUpdated measure each item from the template instead
		/// of using a fixed size.
		/// </summary>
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
		public int ButtonSpacing
		{
			get { return m_buttonSpacing; }
			set
			{
				if (m_buttonSpacing != value)
				{
					m_buttonSpacing = value;
					Rearrange();
				}
			}
		}
		/// <summary>
		/// Setting goes through Select with no animation, so the value is clamped to the item range
		/// and a SelectedIndexChanging handler can cancel it.
		/// </summary>
		public int SelectedIndex
		{
			get { return m_selectedIndex; }
			set
			{
				if (m_selectedIndex != value)
                    Select(value, 0);
			}
		}
		
		/// <summary>
		/// In List mode positions are relative to the first visible item, e.g. first visible at 120
		/// and item at 200 gives x = 80; this also clamps m_firstVisible into 0..count-1. Other
		/// modes reuse the origin offset stored by the last paint.
		/// </summary>
		protected override Rectangle GetBounds(UIBarItem item)
		{
			Size bounds = this.ContentSize;
			int cnt = Items.Count;
			if (cnt <= 0)
				return Rectangle.Empty;
			if (m_navigationMode == NavigationMode.List)
			{
				if (m_firstVisible < 0) m_firstVisible = 0;
				if (m_firstVisible >= cnt) m_firstVisible = cnt - 1;
				UIBarItem first = Items[m_firstVisible];
				if (m_orientation == Orientation.Horizontal)
					return new Rectangle(item.m_position - first.m_position, 0, item.m_size, bounds.Height);
				else
					return new Rectangle(0, item.m_position - first.m_position, bounds.Width, item.m_size);

			}
			else if (m_orientation == Orientation.Horizontal)
				return new Rectangle(m_originOffset.X + item.m_position, m_originOffset.Y, item.m_size, bounds.Height);
			else
				return new Rectangle(m_originOffset.X, m_originOffset.Y + item.m_position, bounds.Width, item.m_size);
		}
		/// <summary>
		/// Selects new item and animates the change, sets new sel.index if not cancelled
		/// </summary>
		public bool Select(int index, uint animationDelay)
		{
			// Clamping makes an index past the end the last item; with no items the index ends as
			// -1.
			if (index < 0) index = 0;
			if (index >= Items.Count) index = Items.Count - 1;
			// Same item but still displaced by a drag: only the offset is brought back to 0
			// (animated or at once), no events are raised and the result is false.
			if (m_selectedIndex == index && m_scrollPos != 0)
			{
				if (animationDelay > 0)
					AnimateScroll(index, animationDelay);
				else
				{
					m_scrollPos = 0;
					this.InvalidateContent();
				}
			}
			else
				if (m_selectedIndex != index)
				{
					SelectedIndexChangingEventArgs args = new SelectedIndexChangingEventArgs(index, m_selectedIndex, ChangeAction.None);
					OnSelectedIndexChanging(args);
					if (!args.Cancel)
					{
					    // The animation runs to completion before the index changes, because
					    // AnimateScroll measures the distance from the current m_selectedIndex;
					    // the offset is then cleared so the new item paints centred.
					    if (animationDelay > 0)
					        AnimateScroll(index, animationDelay);
						m_scrollPos = 0;
					    m_selectedIndex = index;
						OnSelectedIndexChanged(EventArgs.Empty);
					    Invalidate();
					    
						return true;
					}
				}
			// False when the index was unchanged or the change was cancelled.
			return false;
		}



		#endregion
		#region Implementation

		/// <summary>
		/// For each held index the button image is cleared before DelRef releases the cache entry
		/// and, being passed by ref, updates the field; indexes of 0 are skipped.
		/// </summary>
		private void ResetTriangleBmp()
		{
			if (this.m_leftTriangelIndex > 0)
			{
				this.LeftNavigationButton.NormalBackground.Image = null;
                RoundCornerCache.DelRef(ref this.m_leftTriangelIndex);
			}
			if (this.m_rightTriangelIndex > 0)
			{
				this.RightNavigationButton.NormalBackground.Image = null;
                RoundCornerCache.DelRef(ref this.m_rightTriangelIndex);
			}
			if (this.m_leftDisabledTriangelIndex > 0)
			{
				this.LeftNavigationButton.DisabledBackground.Image = null;
                RoundCornerCache.DelRef(ref this.m_leftDisabledTriangelIndex);
			}
			if (this.m_rightDisabledTriangelIndex > 0)
			{
				this.RightNavigationButton.DisabledBackground.Image = null;
                RoundCornerCache.DelRef(ref this.m_rightDisabledTriangelIndex);
			}

		}
        /// <summary>
        /// Returns the cached triangle for the current size, colour and direction: a missing index
        /// is added, an index that no longer matches is released and re-added, and a non-positive
        /// index yields null.
        /// </summary>
        private Bitmap TriangleImage(CacheItemType type, Color triangelColor, ref short triangelIndex)
        {
            if (triangelIndex == 0)
                triangelIndex = RoundCornerCache.TriangleAddRef(m_triangleSize, triangelColor, type);
            else if (!RoundCornerCache.IsValidTriangle(triangelIndex, m_triangleSize, triangelColor, type))
            {
                RoundCornerCache.DelRef(ref triangelIndex);
                triangelIndex = RoundCornerCache.TriangleAddRef(m_triangleSize, triangelColor, type);
            }

            if (triangelIndex > 0)
                 return ((BitmapItem)RoundCornerCache.Get(triangelIndex)).TriangleBmp;
            else
                return null;
        }
		/// <summary>
		/// Arrow direction depends on orientation (left/right versus up/down), so cached arrows
		/// must be rebuilt.
		/// </summary>
		protected override void OnOrientationChanged()
		{
			ResetTriangleBmp();
		}

        /// <summary>
        /// Both sizes scale by the width factor in either orientation and truncate, e.g. 25 × 1.5 =
        /// 37 and 15 × 1.5 = 22.
        /// </summary>
        internal override void Scale(SizeF factor, BoundsSpecified specified)
        {
            m_navigationButtonSize = (int)(m_navigationButtonSize * factor.Width);
            m_triangleSize = (int)(m_triangleSize * factor.Width);
            base.Scale(factor, specified);
        }

        protected override void OnPaint(UIPaintEventArgs e, System.Drawing.Rectangle rect)
        {
            Rectangle render = e.Clip.Rectangle;
            Graphics g = e.Graphics;
            // The arrow strip is the larger of the two sizes, e.g. 25 and 15 give 25.
            int nbSize = m_navigationButtonSize < m_triangleSize ? m_triangleSize : m_navigationButtonSize;
            int n = Items.Count;

            // The left arrow's visibility decides whether any strip is reserved; Rearrange sets
            // both arrows' visibility together.
            if (!this.LeftNavigationButton.Visible)
                nbSize = 0;

            render.Intersect(rect);
            if (nbSize > 0)
            { // Draw navigation buttons


                // Arrows are built lazily here, the first time they are needed after a reset.
                if (m_showTriangle && m_leftTriangelIndex == 0 && m_triangleSize > 0)
                    CreateArrows();
                UIButton nb = LeftNavigationButton;
                Rectangle whereToRender = nb.Bounds;
                // Button Bounds are relative to the content, so they are moved into rect's
                // coordinates before the hit test and drawing.
                whereToRender.Offset(rect.X, rect.Y);
                if (render.IntersectsWith(whereToRender))
                {

                    // In the centred modes the enabled state is refreshed at each paint, so the ends
                    // of the list always disable the matching arrow.
                    if (m_navigationMode != NavigationMode.List)
                        nb.Enabled = (m_selectedIndex > 0);
                    nb.DrawElement(e, whereToRender.Location);
                }
                nb = RightNavigationButton;
                whereToRender = nb.Bounds;
                whereToRender.Offset(rect.X, rect.Y);
                if (render.IntersectsWith(whereToRender))
                {

                    // The right arrow is disabled while the last item is selected.
                    if (m_navigationMode != NavigationMode.List)
                        nb.Enabled = (m_selectedIndex < Items.Count - 1);
                    nb.DrawElement(e, whereToRender.Location);
                }
               // resize bounds
                if (Orientation == Orientation.Horizontal)
                {
                    // Items get the space between the strips, e.g. width 200 and strip 25 leave x
                    // + 25 and width 150.
                    rect.X += nbSize;
                    rect.Width -= 2 * nbSize;
                }
                else
                {
                    rect.Y += nbSize;
                    rect.Height -= 2 * nbSize;
                }
                render.Intersect(rect);
            }
            

            // Recomputed every paint; GetBounds and GetItemAtPoint read the value left here.
            m_originOffset = Point.Empty;
            if (n > 0)
            {
                // The caller's clip is kept so it can be restored after drawing items.
                UIClip initialClip = e.Clip;
	            UIClip clip = new UIClip(e, render);
	            Point itemPosition = rect.Location;
	            Size containerSize = rect.Size;
	
	
	            //set clip region
	            e.SetClip(clip);

                if (m_selectedIndex < 0) m_selectedIndex = 0;
	            // draw items
	            if (m_navigationMode != NavigationMode.List)
	            {

                    NavigationMode mode = m_navigationMode;
		            UIBarItem item = Items[m_selectedIndex];
		            // Centres the selected item, e.g. container 150, item size 40 at position 90,
		            // no drag: 0 + 55 − 90 = −35, so the item spans 55..95; a drag adds
		            // m_scrollPos.
		            if (this.Orientation== Orientation.Horizontal)
			            m_originOffset.X = m_scrollPos + (containerSize.Width - item.m_size) / 2 - item.m_position;
		            else
			            m_originOffset.Y = m_scrollPos + (containerSize.Height - item.m_size) / 2 - item.m_position;
		            // While dragged, every neighbour is drawn so items sliding into view appear.
		            if (m_scrollPos != 0)
			            mode = NavigationMode.CenteredItems;
		            itemPosition.Offset(m_originOffset.X, m_originOffset.Y);

		            Rectangle bounds;
		            if (m_orientation == Orientation.Horizontal)
                        bounds = new Rectangle(itemPosition.X + item.m_position, itemPosition.Y, item.m_size, containerSize.Height);
		            else
                        bounds = new Rectangle(itemPosition.X, itemPosition.Y + item.m_position, containerSize.Width, item.m_size);
		            if (render.IntersectsWith(bounds))
			            this.DrawItem(e, this.m_selectedIndex, item, bounds, true);
		            if (mode != NavigationMode.CenteredOneItem)
		            {
			            int startIndex, lastIndex;
			            // The loops exclude both bounds, so ±2 draws just one item on each side,
			            // e.g. selection 4 draws 3 and 5.
			            if (mode == NavigationMode.CenteredThreeItems)
			            {
				            startIndex = this.m_selectedIndex - 2;
				            lastIndex = this.m_selectedIndex + 2;
			            }
			            else
			            {
				            // ±n reaches every item, limited below by the clamps.
				            startIndex = this.m_selectedIndex - n;
				            lastIndex = this.m_selectedIndex + n;
			            }
			            // Keeps both loops inside 0..n−1 once the exclusive bounds apply.
			            if (startIndex < 0) startIndex = -1;
			            if (lastIndex > n) lastIndex = n;
			            // Walks outward from the selection and stops at the first item outside the
			            // render area, since the rest lie farther out.
			            for (int i = this.m_selectedIndex - 1; i > startIndex; i--)
			            {
				            item = this.Items[i];
                            if (m_orientation == Orientation.Horizontal)
                                bounds = new Rectangle(itemPosition.X + item.m_position, itemPosition.Y, item.m_size, containerSize.Height);
				            else
                                bounds = new Rectangle(itemPosition.X, itemPosition.Y + item.m_position, containerSize.Width, item.m_size);
				            if (!render.IntersectsWith(bounds))
					            break;
				            this.DrawItem(e, i, item, bounds, false);
			            }
			            for (int i = this.m_selectedIndex + 1; i < lastIndex; i++)
			            {
				            item = this.Items[i];
                            if (m_orientation == Orientation.Horizontal)
                                bounds = new Rectangle(itemPosition.X + item.m_position, itemPosition.Y, item.m_size, containerSize.Height);
				            else
                                bounds = new Rectangle(itemPosition.X, itemPosition.Y + item.m_position, containerSize.Width, item.m_size);

				            if (!render.IntersectsWith(bounds))
					            break;
				            this.DrawItem(e, i, item, bounds, false);
			            }
		            }
	            }
	            else
	            {
                    // The first visible item is placed at the area's start; a drag moves
                    // itemPosition only, not m_originOffset, so GetItemAtPoint does not follow the
                    // drag.
                    if (m_orientation == Orientation.Horizontal)
                    {
                        m_originOffset.X = -Items[m_firstVisible].m_position;
		                if (m_scrollPos != 0)
                            itemPosition.X += m_scrollPos;
                    }
                    else
                    {
                        m_originOffset.Y = -Items[m_firstVisible].m_position;
		                if (m_scrollPos != 0)
                            itemPosition.Y += m_scrollPos;
                    }
		            if (m_firstVisible < 0) m_firstVisible = 0;

                    itemPosition.Offset(m_originOffset.X, m_originOffset.Y);
		            // Draws from the first visible item until one falls outside the render area,
		            // flagging the selected one.
		            for (int i = m_firstVisible; i < n; i++)
		            {
			            UIBarItem item = Items[i];
			            Rectangle bounds;
			            if (m_orientation == Orientation.Horizontal)
				            bounds = new Rectangle(itemPosition.X + item.m_position, itemPosition.Y, item.m_size, containerSize.Height);
			            else
				            bounds = new Rectangle(itemPosition.X, itemPosition.Y + item.m_position, containerSize.Width, item.m_size);
			            if (!render.IntersectsWith(bounds))
				            break;
			            DrawItem(e, i, item, bounds, i == m_selectedIndex);
		            }
	            }

	            //reset clipping
	            e.SetClip(initialClip);
	            // The clip region is disposed only after the caller's clip is restored.
	            clip.Region.Dispose();
            }
        }

        /// <summary>
        /// Builds four arrows when none are held: normal ones in the chosen or foreground colour,
        /// disabled ones in gray.
        /// </summary>
        private void CreateArrows()
        {
            if (m_showTriangle && m_triangleSize > 0 && m_leftTriangelIndex == 0)
            {
                Color triangelColor = m_triangleColor != Color.Transparent ? m_triangleColor : this.ActualDrawObjects.ForeColor;
                Color disabledTriangelColor = Color.Gray;


                Image li = null, di = null, ri = null, rdi = null;
                


                if (Orientation == Orientation.Horizontal)
                {
                    li = TriangleImage(CacheItemType.TriangleLeft, triangelColor, ref m_leftTriangelIndex);
                    di = TriangleImage(CacheItemType.TriangleLeft, disabledTriangelColor, ref m_leftDisabledTriangelIndex);
                    ri = TriangleImage(CacheItemType.TriangleRight, triangelColor, ref m_rightTriangelIndex);
                    rdi = TriangleImage(CacheItemType.TriangleRight, disabledTriangelColor, ref m_rightDisabledTriangelIndex);
                   
                }
                else
                {
                    li = TriangleImage(CacheItemType.TriangleUp, triangelColor, ref m_leftTriangelIndex);
                    di = TriangleImage(CacheItemType.TriangleUp, disabledTriangelColor, ref m_leftDisabledTriangelIndex);
                    ri = TriangleImage(CacheItemType.TriangleDown, triangelColor, ref m_rightTriangelIndex);
                    rdi = TriangleImage(CacheItemType.TriangleDown, disabledTriangelColor, ref m_rightDisabledTriangelIndex);
                  
                }

                // Each image is centred on its button's normal or disabled background; the bitmaps
                // come from RoundCornerCache and are released there through ResetTriangleBmp.
                UIBrush back = this.LeftNavigationButton.NormalBackground;
                back.Image = li;
                back.ImageLayout = ImageLayout.Center;
                back.SharedImage = true;
                back = this.LeftNavigationButton.DisabledBackground;
                back.Image = di;
                back.ImageLayout = ImageLayout.Center;
                back.SharedImage = true;
                back = this.RightNavigationButton.NormalBackground;
                back.Image = ri;
                back.ImageLayout = ImageLayout.Center;
                back.SharedImage = true;
                back = this.RightNavigationButton.DisabledBackground;
                back.Image = rdi;
                back.ImageLayout = ImageLayout.Center;
                back.SharedImage = true;
            }
        }
        #endregion

        /// <summary>
        /// The left arrow sits at the start and the right one at the far end, each
        /// m_navigationButtonSize thick across the full cross extent, e.g. width 200 and size 25
        /// put the right arrow at x 175; other elements get an empty area.
        /// </summary>
        protected internal override Rectangle GetElementArea(UIElement element)
        {
            Size bounds = this.ContentSize;
            if (element == LeftNavigationButton)
            {
                if (m_orientation == Orientation.Horizontal)
                    return new Rectangle(0, 0, m_navigationButtonSize, bounds.Height);
                else
                    return new Rectangle(0, 0, bounds.Width, m_navigationButtonSize);
            }
            else if (element == RightNavigationButton)
            {
                if (m_orientation == Orientation.Horizontal)
                    return new Rectangle(bounds.Width - m_navigationButtonSize, 0, m_navigationButtonSize, bounds.Height);
                else
                    return new Rectangle(0, bounds.Height - m_navigationButtonSize, bounds.Width, m_navigationButtonSize);
            }
            return Rectangle.Empty;
        }

        #region Animation effects
        /// <summary>
        /// Turns a released drag into a selection change: a negative offset (content pulled back)
        /// adds item size plus spacing per step and moves forward, a positive one moves backward.
        /// E.g. selection 3, offset −50, sizes 40, spacing 5: −50 → −5 → 40, ending at 5.
        /// </summary>
        private void ScrollToSelection()
        {
            if (Orientation == Orientation.Horizontal)
            {
	            int destSel = m_selectedIndex;
		            int currScroll = m_scrollPos;
		            if (m_scrollPos < 0)
		            {
			            int n = Items.Count;
			            while (destSel < n - 1 && currScroll < 0)
			            {
				            int s = Items[destSel++].m_size;
				            currScroll += m_buttonSpacing + s;
			            }
		            }
		            else if (m_scrollPos > 0)
		            {
			            while (destSel > 0 && currScroll > 0)
			            {
				            int s = Items[destSel--].m_size;
				            currScroll -= m_buttonSpacing + s;
			            }
		            }
		            // The snap is animated over 300 ms through Select, which also raises the
		            // change events.
		            Select(destSel, 300);

            }
            else
            {

                // Same walk for vertical bars; m_size already holds heights in this orientation.
                int destSel = m_selectedIndex;
                int currScroll = m_scrollPos;
                if (m_scrollPos<0)
                {
                    int n = Items.Count;
                    while (destSel < n - 1 && currScroll < 0)
                    {
                        int s = Items[destSel++].m_size;
                        currScroll += this.m_buttonSpacing + s;
                    }
                }
                else if (m_scrollPos > 0)
                {
                    while (destSel > 0 && currScroll > 0)
                    {
                        int s = Items[destSel--].m_size;
                        currScroll -= this.m_buttonSpacing + s;
                    }
                }
                Select(destSel, 300);
            }
        }
        /// <summary>
        /// Blocks the calling thread for animationTime milliseconds, stepping m_scrollPos toward
        /// the target and repainting with Update each time it changes.
        /// </summary>
        private void AnimateScroll(int newSel, uint animationTime)
        {
            if (animationTime > 0)
            {
                PositiveCubicFunc en = default(PositiveCubicFunc);

                // After clamping, an empty list gives -1 and nothing is animated.
                if (newSel < 0) newSel = 0; else if (newSel >= Items.Count) newSel = Items.Count - 1;
                if (newSel < 0) return;

                int destScroll = m_scrollPos;
                if (m_navigationMode != NavigationMode.List)
                    destScroll = this.Items[m_selectedIndex].m_position - this.Items[newSel].m_position;
                uint end = (uint)Environment.TickCount + animationTime;
                uint curTime = (uint)Environment.TickCount;
                uint startTime = curTime;
                int orig = m_scrollPos;
                // Total time and each elapsed time pass through the same function, so k maps its
                // output to pixels.
                animationTime = (uint)en.Function(animationTime);

                double k = (destScroll - m_scrollPos) / (double)animationTime;
                while (end > (uint)Environment.TickCount)
                {
                    curTime = (uint)Environment.TickCount;
                    int time = (int)en.Function(curTime - startTime);
                    int value = orig + (int)(time * k);
                    if (value != m_scrollPos)
                    {
                        m_scrollPos = value;
                        this.InvalidateContent();
                        Update();
                    }
                }
            }
            // The offset is always left at 0, also when no animation ran; Select then updates the
            // index.
            m_scrollPos = 0;
        }
        #endregion

        #region Events and overrides
        /// <summary>
        /// Runs only when the layout flag is set and layout is not suspended, then clears the flag.
        /// </summary>
        protected internal override void OnLayoutUpdated()
        {
            if (HasFlags(ElementInternalFlags.LayoutUpdated) && !IsLayoutSuspended)
            {
                UIStateIcons saveIcons;

                //update fast access vars
                UIButton template = ItemTemplate;
                Size bounds = ContentSize;
                int n = Items.Count;
                // update position of each item, measure its size
                int position = 0;
                // Positions accumulate size + separator + spacing, e.g. sizes 40 and 60 with
                // spacing 5 give positions 0 and 45, and the next starts at 110.
                for (int i = 0; i < n; i++)
                {
                    UIBarItem item = Items[i];
                    item.m_position = position;
	                if (m_buttonSize > 0)
                        item.m_size = m_buttonSize;
	                else
	                {
                        // Measures the item by loading its icons and text into ItemTemplate,
                        // reading DesiredSize along the bar's axis, then putting the template's
                        // own icons back.
                        if (item.m_stateImages != null) item.m_stateImages.TextImageRelation = m_textImageRelation;
                        saveIcons = template.m_stateImages;
                		template.m_stateImages = item.m_stateImages;
		                template.Text = item.Text;
                        item.m_size = (Orientation == Orientation.Horizontal) ? template.DesiredSize.Width : template.DesiredSize.Height;

		                template.m_stateImages = saveIcons;
	                }
	                position += item.m_size + m_separatorThickness + m_buttonSpacing;
                }

                SetFlags(ElementInternalFlags.LayoutUpdated, false);
            }
        }
        internal override void Rearrange()
        {
	        // The fields are checked so a rearrange never creates the buttons through their
	        // properties.
	        if (m_leftNavigationButton != null)
		        m_leftNavigationButton.SetFlags(ElementInternalFlags.RecalculateBounds, true);
            if (m_rightNavigationButton != null)
		        m_rightNavigationButton.SetFlags(ElementInternalFlags.RecalculateBounds, true);
            base.Rearrange();
	        if (m_navigationMode == NavigationMode.List)
	        {
		        int containerExtent = 0;
		        int contentExtent = 0;
                int n = Items.Count;
		        if (n > 0)
		        {
			        UIBarItem lastItem = Items[n - 1];
			        // In List mode arrows show only on overflow, e.g. last item at 300 with size
			        // 40 ends at 340, beyond a width of 200.
			        contentExtent = lastItem.m_position + lastItem.m_size;
                    containerExtent = (Orientation != Orientation.Horizontal) ? ContentSize.Height : ContentSize.Width;
		        }
                LeftNavigationButton.Visible = contentExtent > containerExtent;
                RightNavigationButton.Visible = contentExtent > containerExtent;
		        // update scroll position
                MoveFirstItem(m_firstVisible);
	        }
        }

        protected override void OnForegroundChanged(object sender, UITextEventArgs e)
        {
	        // Arrow buttons are not items, so font or foreground changes are forwarded to them
	        // explicitly.
	        if (m_rightNavigationButton != null)
		        m_rightNavigationButton.ResetActualDrawObjects(DrawObjects.Flags.FontChanged);
            if (m_leftNavigationButton != null)
                m_leftNavigationButton.ResetActualDrawObjects(DrawObjects.Flags.FontChanged);

	        base.OnForegroundChanged(sender, e);
        }

        protected internal override void OnFontChanged(UIElement fontOwner, Font font)
        {
	        if (m_rightNavigationButton != null)
		        m_rightNavigationButton.ResetActualDrawObjects(DrawObjects.Flags.FontChanged);
            if (m_leftNavigationButton != null)
                m_leftNavigationButton.ResetActualDrawObjects(DrawObjects.Flags.FontChanged);

	        base.OnFontChanged(fontOwner, font);
	        // Item sizes depend on the font, so positions and arrow visibility are recomputed.
	        Rearrange();
        }

        protected internal override void OnButtonAdded(UIBaseButtonBar.UIBarItemEventArgs e)
        {
	        base.OnButtonAdded(e);
        }
        /// <summary>
        /// Maps a content point to an item index, or -1. The visible arrow strips are removed
        /// first, then the origin offset from the last paint is undone and the first item whose end
        /// passes the point wins. E.g. x 100, strip 25 → 75, offset −35 → 110; items at 0..40,
        /// 45..85, 90..130 give 2. Only item ends are compared, so a spacing gap counts toward the
        /// next item.
        /// </summary>
        public override int GetItemAtPoint(Point pt)
        {
            Size bounds = ContentSize;
            int nbSize = m_navigationButtonSize < m_triangleSize ? m_triangleSize : m_navigationButtonSize;
            if (m_orientation == Orientation.Horizontal)
            {

                if (nbSize > 0)
                {
                    if (LeftNavigationButton.Visible)
                    {
                        pt.X -= nbSize;
                        bounds.Width -= nbSize;
                    }
                    if (RightNavigationButton.Visible)
                    {
                        bounds.Width -= nbSize;
                    }
                }
			    if (pt.X >= 0 && pt.X < bounds.Width)
			    {
                    pt.Offset(-m_originOffset.X, -m_originOffset.Y);

                    int n = Items.Count;
				    for (int i=0; i<n; i++)
				    {
					    UIBarItem item = Items[i];
					    if (item.m_position + item.m_size > pt.X)
						    return i;
				    }
			    }
            }
            else
            {

                if (nbSize > 0)
                {
                    if (LeftNavigationButton.Visible)
                    {
                        pt.Y -= nbSize;
                        bounds.Height -= nbSize;
                    }
                    if (RightNavigationButton.Visible)
                    {
                        bounds.Height -= nbSize;
                    }
                }
			    if (pt.Y >= 0 && pt.Y < bounds.Height)
			    {
                    pt.Offset(-m_originOffset.X, -m_originOffset.Y);

                    int n = Items.Count;
				    for (int i=0; i<n; i++)
				    {
					    UIBarItem item = Items[i];
					    if (item.m_position + item.m_size > pt.Y)
						    return i;
				    }
			    }
            }
		    return -1;
        }
        protected internal override void OnMouseDown(UIMouseEventArgs e)
        {
	        // A press counts only when it lands on an enabled, visible arrow; presses elsewhere
	        // leave m_navigationButton null and skip the base handler.
	        Point pt = e.ContentLocation;
	        m_navigationButton = null;
	        if (m_leftNavigationButton != null)
	        {
		        Rectangle r = m_leftNavigationButton.Bounds;
		        if (r.Contains(pt))
			        m_navigationButton = m_leftNavigationButton;
	        }
	        if (m_navigationButton == null && m_rightNavigationButton != null)
	        {
		        if (m_rightNavigationButton.Bounds.Contains(pt))
			        m_navigationButton = m_rightNavigationButton;
	        }
	        if (m_navigationButton != null && !m_navigationButton.IsEnabledVisible)
		        m_navigationButton = null;
	        if (m_navigationButton != null)
		        base.OnMouseDown(e);
        }

        protected internal override void OnMouseGestureStarted(UIMouseEventArgs e, GestureDirection gesture)
        {
            // A gesture releases any captured arrow so the movement becomes scrolling.
            m_navigationButton = null;
            base.OnMouseGestureStarted(e, gesture);   
        }
        protected internal override void OnMouseMove(UIMouseEventArgs e)
        {
	        // Offset from the press point along the bar's axis; it becomes m_scrollPos directly.
	        int delta = 0;
	        if (m_orientation == Orientation.Horizontal)
		        delta = e.Location.X - e.MouseDownLocation.X;
	        else
		        delta = e.Location.Y - e.MouseDownLocation.Y;
	        if (m_navigationButton != null)
	        {
		        // Small jitter (up to DPIScaleX(10)) stays with the pressed arrow; beyond that the
		        // arrow is dropped and the move scrolls the items.
		        if (Math.Abs(delta) > Constants.DPIScaleX(10))
			          m_navigationButton = null;
		        else
		        {
		            m_navigationButton.OnMouseMove(e);
		            return;
		        }
	        }
	        if (m_scrollPos != delta)
	        {
		        m_scrollPos = delta;
		        this.Invalidate();
	        }
        }
        protected internal override void OnMouseUp(UIMouseEventArgs e)
        {
            // A captured arrow gets the release; otherwise a dragged bar snaps via
            // ScrollToSelection, and an undragged one falls to the base handler.
            if (m_navigationButton != null)
		        m_navigationButton.OnMouseUp(e);
	        else
		        if (m_scrollPos != 0)
			        ScrollToSelection();
		        else
			        base.OnMouseUp(e);
        }
        protected internal override void OnClick(UIMouseEventArgs e)
        {
            // Arrow clicks shift the first visible item in List mode, or step the selection with a
            // 300 ms animation; Select clamps at the ends.
            if (m_navigationButton != null && Items.Count > 0)
            {
                if (m_navigationMode == NavigationMode.List)
                {
                    int firstVisible = m_firstVisible;
                    if (m_navigationButton == m_leftNavigationButton)
                        firstVisible--;
                    else if (m_navigationButton == m_rightNavigationButton)
                        firstVisible++;
                    MoveFirstItem(firstVisible);
                }
                else
                {
                    int newSel = m_selectedIndex;
                    if (m_navigationButton == m_leftNavigationButton)
                        newSel--;
                    else if (m_navigationButton == m_rightNavigationButton)
                        newSel++;
                    Select(newSel, 300);
                }
            }
        }
        /// <summary>
        /// Limits the first visible index to the largest one that still fills the area: sizes are
        /// subtracted from the last item backward until space runs out. E.g. width 200, five items
        /// of 80: 200 → 120 → 40 → −40 stops at index 2, so the range is 0..2. Spacing is not
        /// subtracted.
        /// </summary>
        private void MoveFirstItem(int firstVisible)
        {
            // get max space available
            int maxSpace;
            if (this.Orientation != Orientation.Horizontal)
                maxSpace = this.ContentSize.Height;
            else
                maxSpace = this.ContentSize.Width;

            // move first vibile element to the left so that the first item is at as left as possible
            int overlap = maxSpace;
            int firstId = Items.Count - 1;
            if (firstVisible < 0)
                firstVisible = 0;
            while (firstId > 0)
            {
                overlap -= Items[firstId].m_size;
                if (overlap < 0)
                    break;
                firstId--;
            }
            if (firstVisible > firstId)
                firstVisible = firstId;

            // invalidate if item changed
            if (firstVisible != m_firstVisible)
            {
                this.m_firstVisible = firstVisible;
                this.LeftNavigationButton.Enabled = firstVisible > 0;
                this.RightNavigationButton.Enabled = firstVisible < firstId;
                this.InvalidateContent();
            }

        }

		#endregion
		#region IAppearance Members

        public override void SetAppearanceStyle(AppearanceStyle style, Color baseColor)
        {

	        // Only arrow buttons already created receive the style.
	        if (m_rightNavigationButton != null)
		        m_rightNavigationButton.SetAppearanceStyle(style, baseColor);
	        if (m_leftNavigationButton != null)
		        m_leftNavigationButton.SetAppearanceStyle(style, baseColor);
	        base.SetAppearanceStyle(style, baseColor);
        }
        internal override void SetAppearanceStyle(UIElementAppearance p, UIThemeStyle colors)
        {
        }

        /// <summary>
        /// Applies the theme to the bar, then gives the "ButtonTemplate" element style text
        /// alignment 0 and the theme's disabled and pressed text colours.
        /// </summary>
        internal override void SetDefaultAppearance(UIElementAppearance p, UIStyle style)
        {
            UIThemeStyle themeColors = style.Colors;
            p.SetControlApparence(themeColors, 1, true);
            UIStyle es;
            // change button appearance
            if ((es = style.AddElementStyle("ButtonTemplate")) != null)
            {
                UIElementAppearance app = es.UIBaseAppearance;
                es.m_textAlignment = 0;
                app.SetForeColor(ElementState.Disabled, themeColors.DisabledText);
                app.SetForeColor(ElementState.Pressed, themeColors.PressedText);
            }
       }
		#endregion
	}
}
