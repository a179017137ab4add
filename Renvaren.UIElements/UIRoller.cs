/*
 * Shows data-bound items as a vertical roller. Each data object is one row of a single-column
 * grid, and the selected row is scrolled onto a fixed line inside a themed background whose image
 * height sets the roller height. Select, clicks and touch scrolling each turn an index or position
 * into a selection, wrapping it when loop scrolling is on, and scroll to index times cell height.
 * Size comes from the optimal cell size plus padding, borders and an optional title strip. The
 * LayoutUpdated flag defers rebuilding the document until OnLayoutUpdated or CalculateSize runs
 * it.
 */
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Windows.Forms;
using Renvaren.UIElements.Design;
using Renvaren.UIElements.Themes;
using Renvaren.Drawing;
using Graphics = System.Drawing.Graphics;
using Rectangle = System.Drawing.Rectangle;
using Color = System.Drawing.Color;
using Brush = System.Drawing.Brush;
using Pen = System.Drawing.Pen;
using Font = System.Drawing.Font;
using FontStyle = System.Drawing.FontStyle;
using Image = System.Drawing.Image;
using Size = System.Drawing.Size;
using Point=System.Drawing.Point;
using SizeF=System.Drawing.SizeF;

namespace Renvaren.UIElements
{
	/// <summary>
	/// Use UIRoller control to display custom content - roller. Roller can have three different default views - normal, loop or infinite.
	/// </summary>
	[Designer(typeof(UIRollerDesigner), typeof(IDesigner))]
	public class UIRoller : UIListView
	{
		/// <summary>
		/// Horizontal padding of the default appearance. The vertical offset of 10 is also forced
		/// into the top padding on each layout pass and is used to place the selection line.
		/// </summary>
		private static int ROLLER_TEXT_OFFSET_W = 4;
		private static int ROLLER_TEXT_OFFSET_H = 10;

		/// <summary>
		/// Creates and initializes new instance of UIRoller class.
		/// </summary>
		public UIRoller()
		{
			// Starts with the first item selected; OnAutoSizeChanged then computes the initial
			// layout rules from the AutoSize state.
			m_selectedIndex = 0;
			m_scrollViewFlags |= ScrollViewFlags.USteps| ScrollViewFlags.Friction | ScrollViewFlags.NoFocusableChildren;
			SetFlags(ElementInternalFlags.AutoSizeMode, true);
			SetFlags(ScrollViewFlags.IgnoreClick, true);
			OnAutoSizeChanged();

			this.Orientation = Orientation.Vertical;
			this.ScrollBarsVisibility = ScrollBars.None;
		}
		
		#region Instance members

		/// <summary>
		/// Height of the roller area without border and title. 0 means not yet known, in which case
		/// RollerHeight falls back to the default background height.
		/// </summary>
		private int					m_rollerHeight = 0;
		private UILabel				m_rollerTitle;
		private bool				m_bShowRollerTitle;

		#endregion

		/// <exclude/>
		protected override internal Size DefaultSize
		{
			get { return UIThemeManager.CurrentTheme.RollerBkgnd.Size; }
		}
		
		/// <exclude/>
		internal int RollerHeight
		{
			get
			{
				// The fallback is stored in the field, so later reads keep that height.
				if (m_rollerHeight == 0)
					m_rollerHeight = DefaultSize.Height;

				return m_rollerHeight;
			}
			set
			{
				if (m_rollerHeight != value)
					m_rollerHeight = value;
			}
		}

		/// <exclude/>
		public override bool Select(int iIndex, bool ensureVisible, int animationDelay)
		{
			// iNewIndex keeps the index as passed in. Only iIndex is wrapped below, and the scroll
			// offset is computed from iNewIndex.
			int			iNewIndex	= iIndex;
			int			iCount;
			int			iOldSelection = SelectedIndex;

			// With loop scrolling and data, the index wraps. With 5 items, -1 becomes 4 and 7
			// becomes 2. Only one count is added to a negative index, so -7 gives -2.
			if(CanScrollInLoop())
				if((iCount = DataObjectCount) > 0)
				{
					if(iIndex < 0)
						iIndex += iCount;
					iIndex %= iCount;
				}

			if(ChangeSelection(iIndex))
			{
				// While a layout update is pending or layout is suspended, no scrolling happens
				// here; OnLayoutUpdated later scrolls to the selected index itself.
				if(!HasFlags(ElementInternalFlags.LayoutUpdated) && IsLayoutSuspended == false)
				{
					Point scrollPos	= ScrollPosition;

					// The offset is index times cell size: cell height 40 and index 3 give Y =
					// 120. A negative animationDelay means the control's own AnimationDelay.
					if(Orientation == Orientation.Vertical)
						scrollPos.Y = CellSize.Height*iNewIndex;
					else
						scrollPos.X = CellSize.Width*iNewIndex;

					if(ScrollPosition != scrollPos)
						SetScrollPosition(scrollPos, animationDelay < 0 ? AnimationDelay : animationDelay);
				}

				// The event is raised whenever ChangeSelection accepts the index, whether or not
				// any scrolling happened.
				OnSelectedIndexChanged(new SelectedIndexChangedEventArgs(iIndex, iOldSelection, m_selectionAction));
				return true;
			}
			
			return false;
		}

		/// <exclude/>
		public override LayoutBehaviorRules LayoutBehavior
		{
			get
			{
				// Recomputed from AutoSize on every read: an auto-sized roller can still be moved
				// and resized, but not horizontally.
				m_layoutRules = LayoutBehaviorRules.MoveableAndSizeable;
				
				if (AutoSize)
					m_layoutRules &= ~LayoutBehaviorRules.SizeableHorizontal;

				return m_layoutRules;
			}
		}

		/// <exclude/>
		protected override void OnAutoSizeChanged()
		{
			m_layoutRules = LayoutBehavior;
		}

		/// <summary>
		/// Gets or sets UILabel used as roller title
		/// </summary>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[Browsable(false)]
		public UILabel TitleTemplate
		{
			get
			{
				// Created on first access with left-top alignment, and registered as a template
				// through the setter.
				if (m_rollerTitle == null)
					TitleTemplate = new UILabel() { TextAlignment = Alignment.LeftTop };

				return m_rollerTitle;
			}
			set
			{
				// Assigning null also turns titles off; any other label is registered as this
				// roller's template.
				m_rollerTitle = value;
				if (m_rollerTitle == null)
					ShowRollerTitles = false;
				else
					m_rollerTitle.RegisterAsTemplate(this);
			}
		}

		/// <summary>
		/// Gets or sets a flag indicating whether a roller title should be shown.
		/// </summary>
		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public bool ShowRollerTitles
		{
			get
			{
				return m_bShowRollerTitle;
			}

			set
			{
				// Showing or hiding the title changes the height by TitleHeight, so the size is
				// recalculated with force set, unless layout is suspended.
				if (m_bShowRollerTitle != value)
				{
					m_bShowRollerTitle = value;
					ResetAutoSizeValue();
					RecalculateSize(true);
				}
			}
		}

		/// <summary>
		/// Gets or sets the text which is used as roller title.
		/// </summary>
		[DefaultValue("")]
		[Category("Appearance")]
		public string Title
		{
			/// <exclude/>
			get
			{
				// Reading does not create the template and returns null when none exists; writing
				// goes through TitleTemplate and so creates it.
				if (m_rollerTitle == null)
					return null;
				return m_rollerTitle.Text;
			}
			/// <exclude/>
			set
			{
				TitleTemplate.Text = value;
				
				if (m_bShowRollerTitle)
					Invalidate();
			}
		}

		/// <summary>
		/// Gets or sets a value indicating whether scrolling of the items changes the first to last or last to first.
		/// </summary>
		[Category("Scrollbars")]
		public bool EnableLoopScroll
		{
			/// <exclude/>
			get
			{
				return HasFlags(ScrollViewFlags.LoopScrollEnabled);
			}
			/// <exclude/>
			set
			{
				EnableScrollInLoop(value);
			}
		}

		/// <exclude/>
		internal int TitleHeight
		{
			get
			{
				UILabel title = TitleTemplate;
				// A font height of 11 and a vertical padding of 2 give 13. Reading this creates
				// the title template if needed.
				return title.FontHeight + title.Padding.Vertical;
			}
		}

		/// <exclude/>
		protected override void ScaleElement(SizeF factor, System.Windows.Forms.BoundsSpecified specified)
		{
			// Without a normal-state background the list-view scaling is used; otherwise the cell
			// sizes are scaled here.
			if(!m_baseAppearance.HasBackground(ElementState.Normal))
			{
				base.ScaleElement(factor, specified);
				return;
			}

			// Sizes are captured before scaling so the end of the method can tell whether the cell
			// size changed.
			Size	minSize	= CellMinimumSize;
			Size	cellSz	= CellSize;

			if(specified != BoundsSpecified.None)
				ScaleLayout(factor);

			if (m_dataTemplate != null)
				m_dataTemplate.Scale(factor, specified);

			if(m_selectedDataTemplate != null)
				m_selectedDataTemplate.Scale(factor, specified);

			if(specified != BoundsSpecified.None)
			{
				// The minimum cell size is scaled with truncation, for example 100x30 by 1.5x1.5
				// gives 150x45, and the optimal cell size is then recomputed.
				CellMinimumSize = new Size((int)(minSize.Width * factor.Width), (int)(minSize.Height * factor.Height));
				ResetAutoCellSize(false);
				m_cellSize = GetOptimalCellSize();
			}
			
			// Only a changed cell size rebuilds the document and recomputes the control size.
			if(cellSz != CellSize)
			{
				ResetAutoSizeValue();	
				SetDocument(m_rows, m_columns, m_cellSize.Height, m_cellSize.Width);
				RecalculateSize(false);
			}
		}
		
		private Size CalculateSize()
		{
			// A pending layout update is run here (UpdateLayout would only flag it again and
			// invalidate, which asks the parent's size and so this size again, without end).
			if(HasFlags(ElementInternalFlags.LayoutUpdated))
			{
				SetFlags(ElementInternalFlags.LayoutUpdated, false);
				DoLayoutUpdate();
			}

			Size size = GetOptimalCellSize();
			int offset = 2 * BorderOffset;
			// Height comes from the m_rollerHeight field, not from the cells: roller height 120,
			// title 14 and border offset 2 give 120 + 14 + 4 = 138. Width is the optimal cell
			// width plus horizontal padding and a border on each side.
			size.Height = m_rollerHeight + (m_bShowRollerTitle ? TitleHeight : 0) + offset;
			size.Width = size.Width + Padding.Horizontal + offset;
			return size;
		}

		/// <exclude />
		protected internal override Size Measure(Graphics gx, Size availableSize)
		{
			return CalculateSize();
		}

		/// <exclude/>
		public override Size DesiredSize
		{
			get
			{
				// Without a container nothing is measured and the theme's default size is
				// returned.
				if (ElementContainer != null)
					return CalculateSize();

				return DefaultSize;
			}
		}


		/// <exclude/>
		internal void RecalculateSize(bool force)
		{
			bool		needToChangeSize = false;
		// While layout is suspended, the forced layout update at the end never runs.
		if(IsLayoutSuspended)
			force = false;
			// there are two possibilities where roller height depends on font height   : page or container, but not roller panel
			// we need to update size of these containers.

			SetFlags(ElementInternalFlags.RecalculateBounds | ElementInternalFlags.LayoutUpdated, true);
			// Both this roller and its parent are flagged for new bounds. A UIRollerPanel parent
			// is left to rearrange its rollers. Any other parent, or no parent when this is a
			// containers panel, makes the roller resize itself now.
			if (Parent != null)
			{
				Parent.SetFlags(ElementInternalFlags.RecalculateBounds | ElementInternalFlags.RearrangePanel, true);

				if (Parent is UIRollerPanel)
				{
					Parent.SetFlags(ElementInternalFlags.RecalculateBounds | ElementInternalFlags.RearrangePanel, true);
				}
				else
					needToChangeSize = true;
			}
			else
				if (IsContainersPanel)
					needToChangeSize = true;

			if (needToChangeSize)
			{
				// EstimatedDataFitSize keeps the current width unless AutoSize is on.
				Size size = EstimatedDataFitSize(false);
				Size oldSize = Size;
				if (size != oldSize)
				{
					SetSize(size);
				}
			}
			// With force, the layout update runs now instead of waiting for the LayoutUpdated flag
			// set above.
			if(force)
			{
				DoLayoutUpdate();
				Invalidate();
			}

		}

		private int EstimatedRollerHeight
		{
			// Same height formula as CalculateSize; OnResize compares each new size against it.
			get { return m_rollerHeight + 2 * BorderOffset + (m_bShowRollerTitle ? TitleHeight : 0); }
		}

		internal int GetOptimalWidth()
		{
			// Cell width plus horizontal padding plus a border on each side.
			return GetOptimalCellSize().Width + Padding.Horizontal + 2 * BorderOffset;
		}

		/// <exclude/>
		public Size EstimatedDataFitSize(bool bApplyAutosizeFlag)
		{
			int		iDoubleBorder = 2 * BorderOffset;
			int		estimatedWidth;
			Size	optimalCellSize;

			// A fixed-size roller keeps its current width; the height is always roller height,
			// plus the title when shown, plus both borders.
			if (AutoSize == false)
				estimatedWidth = Width;
			else
			{
				optimalCellSize = GetOptimalCellSize();
				estimatedWidth = optimalCellSize.Width + Padding.Horizontal + iDoubleBorder;
			}

			return new Size(estimatedWidth, m_rollerHeight + (m_bShowRollerTitle ? TitleHeight : 0) + iDoubleBorder);
		}


		/// <exclude/>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[Browsable(false)]
		public Size EstimatedMinimumSize
		{
			get
			{
				int iDoubleBorder = 2 * BorderOffset;
				// Built like EstimatedDataFitSize, but from the minimum cell width.
				return new Size(CellMinimumSize.Width + Padding.Horizontal + iDoubleBorder, 
					m_rollerHeight + (m_bShowRollerTitle ? TitleHeight : 0) + iDoubleBorder);
			}
		}

		/// <exclude/>
		internal Size SetCtrlWidth(int w)
		{
			int iDoubleBorder = 2 * BorderOffset;
			// Turns an outer width into a cell width. w = 120, with horizontal padding 8 and
			// border offset 2, gives a 108-wide cell and a returned width of 120. When the result
			// is 0 or less, the old cell width is kept and the returned width is built from it.
			int width = w - Padding.Horizontal - iDoubleBorder;

			Size layoutSize = new Size(0, m_rollerHeight + (m_bShowRollerTitle ? TitleHeight : 0) + iDoubleBorder);
			
			if(width > 0)
				m_cellSize = new Size(width, GetOptimalCellSize().Height);

			SetDocument(m_rows, m_columns, m_cellSize.Height, m_cellSize.Width);
			layoutSize.Width = m_cellSize.Width + Padding.Horizontal + iDoubleBorder;
			
			return layoutSize;
		}

		/// <exclude/>
		public override Rectangle ContentRectangle
		{
			get
			{
				// The title strip counts as extra top padding, so items lie below it. Size
				// 150x160, border 2, padding 4/10/4/10 and title 14 give a rectangle at (6,26) of
				// 138x122.
				Thickness pad = Padding;
				Size size = Size;
				int iOffset = BorderOffset;
				
				if(m_bShowRollerTitle)
					pad.Top += TitleHeight;

				size.Width -= 2 * iOffset + pad.Horizontal;
				size.Height -= 2 * iOffset + pad.Vertical;

				return new Rectangle(iOffset + pad.Left, iOffset + pad.Top, size.Width, size.Height);
			}
		}
		
		/// <exclude/>
		internal override void DrawElement(UIPaintEventArgs e, Point pos)
		{
			int			iSelectedIndex = m_selectedIndex;
			Rectangle	drawBounds;
			
			// While scrolling, the selection is hidden as -1 so the base draws no selected item;
			// the real index is put back after drawing.
			if(IsScrolling)
				m_selectedIndex = -1;

			if(m_bShowRollerTitle)
			{
				int			titleHeight = TitleHeight;
				drawBounds = Bounds;
				drawBounds.Height = titleHeight;
				// The title is drawn only when the clip rectangle starts above the title's bottom
				// edge.
				if(e.Clip.Rectangle.Y < pos.Y + drawBounds.Height)
					TitleTemplate.DrawElement(e, pos, drawBounds.Size);
			}
		
			//draw roller
			base.DrawElement(e, pos);

			m_selectedIndex = iSelectedIndex;
		}

		/// <exclude/>
		protected override internal void OnPaintBackground(UIPaintEventArgs e, Point p)
		{	
			// Nothing is painted without a fill. With a title shown, only the area below the title
			// strip is filled.
			if (m_actualDrawObjects.HasFiil == false)
				return;
			if(m_bShowRollerTitle)
			{
				int titleHeight = TitleHeight;
				Rectangle rc = Bounds;
				rc.Y += titleHeight;
				rc.Height -= titleHeight;
				m_actualDrawObjects.FillRectangle(e, rc, p, true);
			}
			else
				base.OnPaintBackground(e, p);
		}

		/// <exclude/>
		protected override internal void OnClick(UIMouseEventArgs e)
		{
			// Only an enabled roller and a left click inside the content area change the
			// selection; the base handler runs in every case.
			if (Enabled && e.Button == System.Windows.Forms.MouseButtons.Left)
			{
				Rectangle innerRect = ContentRectangle;
				if (innerRect.Contains(e.Location))
				{
					int index = PositionToIndex(e.ContentLocation, false);

					if (index != m_selectedIndex)
					{
						// Out-of-range indexes are accepted only with loop scrolling, where Select
						// wraps them. The mouse action is recorded for the event, then reset, and
						// the move uses an animation delay of 300.
						if ((index >= 0 && index < DataObjectCount) || CanScrollInLoop())
						{
							m_selectionAction = ChangeAction.Mouse;
							Select(index, false, 300);
							m_selectionAction = ChangeAction.None;
						}
					}
				}
			}
			
			base.OnClick(e);
		}
		
		internal RollerBkgnd CreateRollerImage(int rollerHeight)
		{
			int			minHeight = Constants.DPIScaleY(80);
			RollerBkgnd	rb;

			// The space taken by the border and title is removed first, so the roller
			// image gets only the inner height. That height is never below 80 DPI-scaled pixels.
			rollerHeight -= 2 * BorderOffset;

			if (ShowRollerTitles == true)
				rollerHeight -= TitleHeight;

			if (rollerHeight < minHeight)
				rollerHeight = minHeight;

			// No image is made when the height already equals RollerHeight, and null is also
			// returned when the theme gave no bitmap. For example, 150 with border offset 2 and
			// title 14 becomes 132.
			if (RollerHeight != rollerHeight)
			{	
				rb = UIThemeManager.CurrentTheme.CreateRollerBkgnd(rollerHeight);
				if (rb.RollerBmp == null)
					return null;
				return rb;
			}
			return null;
		}
		
		/// <exclude/>
		protected override void OnResize(Size newCtrlSize)
		{
			// A height that matches the estimate is a normal resize; any other height is either
			// taken with a new background image or forced back to the estimate.
			int estimatedHeight = EstimatedRollerHeight;

			if (estimatedHeight != newCtrlSize.Height)
			{
				// Only a roller with a parent other than UIRollerPanel can take a new height; the
				// theme builds a background for it and base resizing goes on.
				if (Parent != null && (Parent is UIRollerPanel) == false)
				{
					RollerBkgnd rb = CreateRollerImage(newCtrlSize.Height);
					if (rb != null)
					{
						rb.SetBrushImage(NormalBackground, false);
						base.OnResize(newCtrlSize);
						return;
					}
				}

				// Without a new image, the layout height is reset to the estimate and base
				// resizing is skipped; a containers panel also resizes its container to that
				// height.
				m_layout.Height = estimatedHeight;

				if (IsContainersPanel)
				{
					newCtrlSize.Height = estimatedHeight;
					SetContainerSize(newCtrlSize);
				}
			}
			else
				base.OnResize(newCtrlSize);
		}

		/// <exclude/>
		protected override internal void OnFontChanged(UIElement fontOwner, Font font)
		{
			// Both templates reset their fonts before any size is recomputed.
			if (m_dataTemplate != null)
				m_dataTemplate.ResetFont();

			if (m_selectedDataTemplate != null)
				m_selectedDataTemplate.ResetFont();

			// With no data nothing is resized. A font change owned by this roller inside a
			// UIRollerPanel rearranges the panel when RearrangePanel is set on this roller.
			if (DataObjectCount != 0)
			{
				ResetAutoCellSize(false);
				RecalculateSize(false);

				if (Parent != null && (Parent is UIRollerPanel) && fontOwner == this &&
					HasFlags(ElementInternalFlags.RearrangePanel))
				{
					UIRollerPanel URP = Parent as UIRollerPanel;
					URP.Rearrange();
				}
			}
		}

		/// <exclude/>
		protected override void OnBackgroundChanged(object sender, UIBrushEventArgs e)
		{
			base.OnBackgroundChanged(sender, e);

			// Only border-thickness or image changes affect size. A new background image sets the
			// roller height, so a 200-pixel image gives a roller height of 200.
			if ((e.Property & BrushProperty.BorderThickness) == BrushProperty.BorderThickness ||
				(e.Property & BrushProperty.Image) == BrushProperty.Image)
			{
				if (BackgroundImage != null)
					m_rollerHeight = BackgroundImage.Height;

				ResetAutoSizeValue();
				RecalculateSize(false);
			}
		}
		
		/// <exclude/>
		protected override void OnScrollPropertyChanged()
		{
			// After a scroll setting changes, the document is rebuilt and the selected item is put
			// back at index times cell size.
			SetDocument(m_rows, m_columns, m_cellSize.Height, m_cellSize.Width);

			if(SelectedIndex >= 0)
			{
				Point pos = ScrollPosition;
				if(Orientation == Orientation.Vertical)
				{
					Size cellSize = CellSize;
					pos.Y = cellSize.Height * SelectedIndex;
				}
				else
					pos.X = CellSize.Width * SelectedIndex;

				if(ScrollPosition != pos)
					ScrollPosition = pos;
			}

			base.OnScrollPropertyChanged();
		}
		
		/// <exclude/>
		internal override Point ValidateScrollPosition(Point scrollPosition)
		{
			// Without loop scrolling, the position on the roller's axis is clamped from 0 to
			// document size minus grid size, and the other axis is zeroed; document height 400 and
			// grid height 120 allow Y from 0 to 280. The upper clamp runs first, so a document
			// shorter than the grid ends at 0.
			if(CanScrollInLoop() == false)
			{
				int max;
				if(Orientation == Orientation.Vertical)
				{
					scrollPosition.X = 0;
					if(scrollPosition.Y > (max = DocumentSize.Height - GridSize.Height))
						scrollPosition.Y = max;
					if(scrollPosition.Y < 0)
						scrollPosition.Y = 0;
				}
				else
				{
					scrollPosition.Y = 0;
					if(scrollPosition.X > (max = DocumentSize.Width - GridSize.Width))
						scrollPosition.X = max;
					if(scrollPosition.X < 0)
						scrollPosition.X = 0;
				}
			}

			return scrollPosition;
		}

		/// <exclude/>
		internal override bool SupportDynamicRows()
		{
			// Rows are fixed at one per data object by OnLayoutUpdated.
			return false;
		}

		/// <exclude/>
		protected internal override void OnLayoutUpdated()
		{
			int			viewWidth;
			Orientation	orientation		= Orientation.Vertical;
			Size		oldSize;
			Size		estimatedSize;
			int			iRow;
			Point		point;
			int			iDataObjCount	= DataObjectCount;
		
			// Clears the pending flag that RecalculateSize and the other callers set.
			SetFlags(ElementInternalFlags.LayoutUpdated, false);

			oldSize = Size;

			// Top padding is reset to 10 on every pass, whatever the style set.
			Padding = new Thickness(Padding.Left, ROLLER_TEXT_OFFSET_H, Padding.Right, Padding.Bottom);
			
			// The local orientation is vertical, so each data object gets its own row in one
			// column.
			if (orientation == Orientation.Horizontal)
			{
				m_columns = iDataObjCount;
				m_rows = 1;
			}
			else
			{
				m_rows = iDataObjCount;
				m_columns = 1;
			}
			
			m_cellSize = GetOptimalCellSize();

			// A fixed-size roller stretches the cell to the width inside padding and borders when
			// that is more than 1. An auto-sized roller has a UIRollerPanel parent flagged for
			// rearranging, or resizes itself in a UIPanel, unless the parent is already
			// rearranging.
			if (AutoSize == false)
			{
				int iDoubleBorder = 2 * BorderOffset;
				viewWidth = Size.Width - (Padding.Horizontal + iDoubleBorder);
				if(viewWidth > 1)
					m_cellSize.Width = viewWidth;
			}
			else if (Parent != null && Parent.HasFlags(ElementInternalFlags.IsRearranging) == false)
			{
				if (Parent is UIRollerPanel)
				{
					estimatedSize = EstimatedDataFitSize(false);
					if (oldSize != estimatedSize)
						(Parent as UIRollerPanel).SetFlags(ElementInternalFlags.RearrangePanel, true);

				}
				else if (Parent is UIPanel)
				{
					estimatedSize = EstimatedDataFitSize(false);
					if (oldSize != estimatedSize)
						SetSize(estimatedSize);
				}
			}
			
			// The selection line is the middle of the roller less the text offsets, and the
			// document origin is shifted so a cell's center sits on it. Roller height 200, a
			// scaled 1 of 1 and cell height 40 give iRow = (200 - 20 - 1) / 2 = 89 and an origin Y
			// of 69.
			iRow = (m_rollerHeight - 2 * ROLLER_TEXT_OFFSET_H - Constants.DPIScaleY(1)) / 2;
			SetDocument(m_rows, m_columns, m_cellSize.Height, m_cellSize.Width, new Point(0, iRow - m_cellSize.Height / 2));

			// With data, the selected index, or 0 when none is selected, is scrolled into place at
			// once.
			if(iDataObjCount > 0)
			{
				int cellIndex = m_selectedIndex;
				if(cellIndex < 0)
					cellIndex = 0;
				
				point = IndexToPosition(cellIndex);

				if(ScrollPosition != point)
					SetScrollPosition(point, 0);
			}
		}
		
		/// <exclude/>
		public override void ResetScrollPosition()
		{
			// With data, the roller returns to the first item and selects it; without data the
			// list-view reset is used.
			if (DataObjectCount > 0)
			{
				SetScrollPosition(Point.Empty, ScrollType.None);

				if (SelectedIndex != 0)
					SelectedIndex = 0;

				HideAutoScrollers();
			}
			else
				base.ResetScrollPosition();
		}

		/// <summary>
		/// Guards against re-entry: a call that arrives while OnTouchScroll is running returns at
		/// once.
		/// </summary>
		private bool bOnTouchScrollLocked = false;
		/// <exclude/>
		protected internal override void OnTouchScroll(UIScrollEventArgs e)
		{
			if (bOnTouchScrollLocked)
				return;
			bOnTouchScrollLocked = true;
			int oldSelectedIndex = m_selectedIndex;
			bool state = false;
			// When scrolling ends or lands, the index under the landing position is taken modulo
			// the item count, so 7 with 5 items gives 2, or -1 with no data. Moved() is read
			// before the base handler runs.
			if(e.Type == ScrollType.End || e.Type == ScrollType.Land)
			{
				m_selectedIndex = PositionToIndex(e.NewScrollPosition, true);
				m_selectedIndex = DataObjectCount > 0 ?  m_selectedIndex % DataObjectCount : -1;
				state = Moved() == false;

			}
			base.OnTouchScroll(e);

			if(e.Type == ScrollType.End || e.Type == ScrollType.Land)
			{
				if (state == true)
					Invalidate(SelectedIndex);

				// The old index is put back first, so Select starts from the previous selection
				// and reports it as the old index.
				if (oldSelectedIndex != m_selectedIndex)
				{
					int iNewIndex = m_selectedIndex;
					m_selectedIndex = oldSelectedIndex;

					Select(iNewIndex, false, 0);
				}
			}

			bOnTouchScrollLocked = false;
		}

		/// <exclude/>
		protected override void OnKeyDown(KeyEventArgs e)
		{
			base.OnKeyDown(e);

			if (e.Handled == false)
			{
				// Up and Down are swallowed when the base left them unhandled; Left, Right and Tab
				// are handed to a UIRollerPanel parent.
				if (e.KeyCode == System.Windows.Forms.Keys.Up || e.KeyCode == System.Windows.Forms.Keys.Down)
				{
					e.Handled = true;
					return;
				}

				if (e.KeyCode == System.Windows.Forms.Keys.Left || e.KeyCode == System.Windows.Forms.Keys.Right ||
					e.KeyCode == System.Windows.Forms.Keys.Tab)
				{
					if (Parent is UIRollerPanel)
						(Parent as UIRollerPanel).ProcessKeyDown(e);
				}
			}
		}

		/// <exclude/>
		protected override void OnInitializeStyle(UIStyle style, string styleName)
		{
			base.OnInitializeStyle(style, styleName);

			// The roller height follows the background image that the style supplies.
			if (BackgroundImage != null)
				m_rollerHeight = BackgroundImage.Height;
		}

		/// <exclude/>
		internal override void SetAppearanceStyle(UIElementAppearance p, UIThemeStyle colors)
		{
		}

		/// <summary>
		/// Shared title defaults; SetDefaultAppearance clones the font for each style, so no two
		/// styles share one Font instance.
		/// </summary>
		internal static System.Drawing.Color m_DefaultTitleColor = System.Drawing.Color.FromArgb(220, 220, 220);
		internal static System.Drawing.Color m_DefaultTitleBackColor = System.Drawing.Color.Black;
		internal static System.Drawing.Font m_DefaultTitleFont = new Font("Tahoma", 7.0f, FontStyle.Regular);

		/// <exclude/>
		internal override void SetDefaultAppearance(UIElementAppearance p, UIStyle style)
		{
			Image rollerImage = null;

			//Normal State default appearance
			UIBrush br = p.ValidBackground(ElementState.Normal);
			// The theme's roller image goes on the borderless normal brush, and its height becomes
			// RollerHeight; UIColorRoller later overrides part of this look.
			br.BorderThickness = 0;
			rollerImage = UIThemeManager.CurrentTheme.RollerBkgnd.SetBrushImage(br, true);
			if (rollerImage != null)
				RollerHeight = rollerImage.Height;

			TextAlignment = Alignment.LeftTop;
			Padding = new Thickness(ROLLER_TEXT_OFFSET_W, ROLLER_TEXT_OFFSET_H,
				ROLLER_TEXT_OFFSET_W, ROLLER_TEXT_OFFSET_H);
			UIText t = p.ValidText(ElementState.Normal);
			t.Font = new Font("Tahoma", 17, FontStyle.Regular);
			t.ForeColor = System.Drawing.Color.DimGray;

			//besides normal state default appearance we add default style's
			if (style != null)
			{
				UIStyle _subStyle;

				// Sub-styles are added only when a style object is given: Title with the default
				// title colors and a cloned font, and SelectedDataTemplate with black text.
				if ((_subStyle = style.AddElementStyle("Title")) != null)
				{
					p = _subStyle.UIBaseAppearance;

					_subStyle.m_padding = new Thickness(0, 0, 2, 2);
					_subStyle.m_textAlignment = Renvaren.Drawing.Alignment.LeftTop;

					p.SetBrush(ElementState.Normal, m_DefaultTitleBackColor, System.Drawing.Color.Transparent, 0);
					t = p.ValidText(ElementState.Normal);
					t.ForeColor= m_DefaultTitleColor;
					t.Font = (Font)m_DefaultTitleFont.Clone();
				}

				if ((_subStyle = style.AddElementStyle("SelectedDataTemplate")) != null)
				{
					p = _subStyle.UIBaseAppearance;

					_subStyle.m_textAlignment = Renvaren.Drawing.Alignment.LeftTop;
					p.SetForeColor(ElementState.Normal, System.Drawing.Color.Black);
				}
			}
		}

		#region BindableElement members
		/// <summary>
		/// Gets or sets data to display in control.
		/// </summary>
		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public override string Text
		{
			/// <exclude/>
			get { return base.Text; }
			/// <exclude/>
			set { base.Text = value; }
		}
		#endregion
	};
}
