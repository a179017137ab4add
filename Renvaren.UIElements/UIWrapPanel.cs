using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Renvaren.ComponentModel;

namespace Renvaren.UIElements
{
	/// <summary>
	/// Represents a standard panel that supports UIElements controls as children
	/// and arranges them to fit the size of panel using the specified alignment rules.
	/// </summary>
	public class UIWrapPanel : UIStackPanel
	{
		/// <summary>
		///  Initialize a new instance of the <see cref="UIWrapPanel"/>.
		/// </summary>
		public UIWrapPanel()
			: base()
		{
			this.SetFlags(ElementInternalFlags.RearrangeOnChildLayoutChanged, true);

			// Wrap panels default to horizontal rows, unlike the vertical default of the base
			// stack panel.
			this.m_orientation = Orientation.Horizontal;
		}
		/// <summary>
		///  Initialize a new instance of the <see cref="UIWrapPanel"/>.
		/// </summary>
		public UIWrapPanel(UIScrollView src)
			: base(src)
		{
			this.SetFlags(ElementInternalFlags.RearrangeOnChildLayoutChanged, true);

			this.m_orientation = Orientation.Horizontal;
		}

		/// <summary>
		/// Get or sets the horizontal dimension to be allocated to each added child element.
		/// </summary>
		/// <remarks>
		///  When <see cref="ChildrenHorizontalAlignment"/> == <see cref="HAlignment.Stretch"/>, the <see cref="UIWrapPanel"/> will attempt to stretch each added child element to fit
		///  the available horizontal area of panel.The ChildrenTileWidth is the minimum horizontal dimension to be used to calculate the number of child elements that
		///  should be fit on each row of the panel.When <see cref="ChildrenHorizontalAlignment"/> != <see cref="HAlignment.Stretch"/>, the <see cref="UIWrapPanel"/> will not
		///  attempt to stretch each added child element to add more childs on each row of the panel.
		/// </remarks>
		[Category("Layout")]
		public HAlignment ChildrenHorizontalAlignment
		{
			get {
				return m_childrenHAlignment;
			}
			set {
				if (this.m_childrenHAlignment != value) {
					this.m_childrenHAlignment = value;

					this.Rearrange();
				}
			}
		}
		private HAlignment m_childrenHAlignment;

		/// <summary>
		/// Gets or sets the vertical dimension to be allocated to each added child element.
		/// </summary>
		/// <remarks>
		/// When <see cref="ChildrenVerticalAlignment"/> == <see cref="VAlignment.Stretch"/>, the <see cref="UIWrapPanel"/> will attempt to stretch each added all the child elements
		/// on the same row to fit the available area of panel on the vertical dimension. The ChildrenTileHeight is the minimum vertical dimension to be used
		/// to calculate the bound for stretching.When <see cref="ChildrenVerticalAlignment"/> != <see cref="VAlignment.Stretch"/>, the <see cref="UIWrapPanel"/> will not
		/// attempt to stretch each added child element vertically.
		/// </remarks>
		[Category("Layout")]
		public VAlignment ChildrenVerticalAlignment
		{
			get {
				return m_childrenVAlignment;
			}
			set { 
				if (this.m_childrenVAlignment != value) {
					this.m_childrenVAlignment = value;

					this.Rearrange();
				}
			}
		}
		private VAlignment m_childrenVAlignment;
		
		internal override void Scale(SizeF factor, System.Windows.Forms.BoundsSpecified specified)
		{
			// The flag is set before scaling, so the scaled children are laid out again.
			this.SetFlags(ElementInternalFlags.RearrangePanel, true);
			base.Scale(factor, specified);
		}

		/// <summary>
		/// This advances i past the children that fit in one row of contentSize.Width and returns
		/// that row's width without trailing padding, with height set to the tallest child.
		/// </summary>
		private int CalcChildrenWidth(ref int i, ref int height, Size contentSize, int hPadding)
		{
			int width = 0;
			int count = this.Children.Count;
			height = 0;
			while (i < count) {
				UIElement child = this.Children[i];

				if (child.ElementIsVisible)
				{
					// compute estimated size that respects min and max constraints
					Size childSize = child.EstimatedSize(contentSize);
					// The child that overflows is taken back out and left for the next row; i is
					// not advanced past it.
					if ((width += childSize.Width) > contentSize.Width) {
						width -= childSize.Width;
						break;
					}
					width += hPadding;
					if (height < childSize.Height)
						height = childSize.Height;
				}
				++i;
			}
			if (height > 0)
				return width - hPadding;	// width + last padding
			// If no visible child fit, one child is still consumed with its own size, so the
			// caller's loop always moves forward even when a child is wider than the panel.
			if (i < count) {
				UIElement child = this.Children[i++];
				if (child.ElementIsVisible) {
					height = child.Height;
					return child.Width;
				}
			}

			return 0;
		}

		/// <summary>
		/// This is the column counterpart of CalcChildrenWidth: it advances i through one column
		/// and sets width to the widest child in it.
		/// </summary>
		private int CalcChildrenHeight(ref int i, ref int width, Size contentSize , int vPadding)
		{
			int height = 0;
			int count = this.Children.Count;
			width = 0;
			while (i < count) {
				UIElement child = this.Children[i];

				if (child.ElementIsVisible) {

					// compute estimated size that respects min and max constraints
					Size childSize = child.EstimatedSize(contentSize);
					if ((height += childSize.Height) > contentSize.Height) {
						height -= childSize.Height;
						break;
					}
					height += vPadding;
					if (width < childSize.Width)
						width = childSize.Width;
				}
				++i;
			}
			if (width > 0)
				return height - vPadding;	// height + last padding
			// A child taller than the panel forms a column alone, so the caller's loop never
			// stalls.
			if (i < count) {
				UIElement child = this.Children[i++];
				if (child.ElementIsVisible) {
					width = child.Width;
					return child.Height;
				}
			}
			return 0;
		}

		/// <summary>
		/// Recalculates the layout of the panel.
		/// Called when size of the panel is changed or children are added/removed or their position or size changed
		/// </summary>
		/// <param name="contentSize">Size of the <see cref="UIElementContainer.ClientRequestedSize">ClientRequestedSize</see> of parent element container</param>
		protected override Size OnRearrange(Size contentSize)
		{
			if (this.Children == null || this.Children.Count == 0)
			{
				// An empty panel reports no size at all.
				return Size.Empty;
			}
			int count = this.Children.Count;

			int childHorizontalPadding = this.ChildrenSpacing.Width;
			int childVerticalPadding = this.ChildrenSpacing.Height;
			if (this.Orientation == Orientation.Vertical)
			{
				Rectangle rc = Rectangle.Empty;

				int heightInitial = contentSize.Height;
				int widthInitially = 0;

				int maxActualRowWidth = 0;
				int stretchOffsetX = 0;
				
				// at first, determine row width
				if (this.m_childrenHAlignment == 0)
				{
					// the grid should autosize itself in the horizontal direction
					contentSize.Width = 0;
				}
				else {

					int actualWidth = 0, columnCount = 0;
					for (int i = 0; i < count; i++)
					{
						int j = i;
						int height = 0;
						// This counts columns and sums their widths to place the whole block for
						// the horizontal alignment.
						CalcChildrenHeight(ref j, ref height, contentSize, childVerticalPadding);

						actualWidth += height + childHorizontalPadding;
						columnCount++;
						// The loop's increment then resumes at j, the first child of the next
						// column.
						i = j - 1;
					}
					actualWidth -= childHorizontalPadding;	// last padding

					if (m_childrenHAlignment == HAlignment.Center)
						contentSize.Width = (contentSize.Width - actualWidth) / 2;
					else if (m_childrenHAlignment == HAlignment.Right)
						contentSize.Width = contentSize.Width - actualWidth;
					else
					{	// HAlignment.Stretch
						// There are n-1 gaps between n columns; for example, 300 px of free width
						// over 4 columns gives 100 px extra per gap.
						if (--columnCount > 0)
							stretchOffsetX = (contentSize.Width - actualWidth) / columnCount;
						contentSize.Width = 0;
					}
				}
				for (int i = 0; i < count; i++)
				{
					// and other column(s)
					int j = i;
					int rowHeight = 0;
					maxActualRowWidth = 0;
					int stretchOffsetY = 0;

					rowHeight = CalcChildrenHeight(ref j, ref maxActualRowWidth, contentSize, childVerticalPadding);

					rc.Y = 0;
					if (m_childrenVAlignment == VAlignment.Stretch)
					{
						// The free height is shared among the j-i children of this column, hidden
						// ones included.
						stretchOffsetY = (heightInitial - rowHeight) / (j - i);
					}
					else
					{
						if (m_childrenVAlignment == VAlignment.Bottom)
							rc.Y = (heightInitial - rowHeight);
						else if (m_childrenVAlignment == VAlignment.Center)
							rc.Y = (heightInitial - rowHeight) / 2;
					}

					// layout children
					rc.X = contentSize.Width;
					rc.Width = maxActualRowWidth;
					for (int k = i; k < j; k++)
					{
						UIElement child = this.Children[k];
						if (!child.ElementIsVisible)
							continue;

						// compute estimated size that respects min and max constraints
						Size childSize = child.EstimatedSize(contentSize);
						rc.Height = childSize.Height + stretchOffsetY;

						child.SetWrapPanelPosition(rc);
						rc.Y += rc.Height + childVerticalPadding;
					}
				
					i = j - 1;

					if (widthInitially < rc.Y)
						widthInitially = rc.Y;

					// contentSize.Width is reused as the X cursor for the next column.
					contentSize.Width += maxActualRowWidth + childHorizontalPadding + stretchOffsetX;
				}

				// return content size
				contentSize.Height = widthInitially - childVerticalPadding; // widthInitially + last padding
				// Only the last stretch offset and padding are removed, matching the gaps between
				// columns.
				contentSize.Width -= childHorizontalPadding + stretchOffsetX;	//last padding + strechOffsetXY*columnCount

			}else
			{
				Rectangle rc = Rectangle.Empty;

				int maxActualRowHeight = 0;
				int stretchOffsetY = 0;

				int widthInitial = contentSize.Width;

				// at first, determine column height
				if (this.m_childrenVAlignment == 0)
				{
					// the grid should autosize itself in the vertical direction
					contentSize.Height = 0;
				}
				else {

					int actualHeight = 0, rowCount = 0;
					for (int i = 0; i < count; i++)
					{
						int j = i;
						int width = 0;
						CalcChildrenWidth(ref j, ref width, contentSize, childHorizontalPadding);

						actualHeight += width + childVerticalPadding;
						rowCount++;
						i = j - 1;
					}
					actualHeight -= childVerticalPadding;	// last padding

					if (m_childrenVAlignment == VAlignment.Center)
						contentSize.Height = (contentSize.Height - actualHeight) / 2;
					else if (m_childrenVAlignment == VAlignment.Bottom)
						contentSize.Height = contentSize.Height - actualHeight;
					else
					{	// VAlignment.Stretch
						// Rows are stretched across the gaps between them: 3 rows get two gaps of
						// the leftover height.
						if (--rowCount > 0)
							stretchOffsetY = (contentSize.Height - actualHeight) / rowCount;
						contentSize.Height = 0;
					}
				}
				
				for (int i = 0; i < count; i++)
				{
					int j = i;
					int maxActualColWidth = 0;
					int stretchOffsetX = 0;
					// determine first column width
					int colWidth = CalcChildrenWidth(ref j, ref maxActualColWidth, contentSize, childHorizontalPadding);

					rc.X = 0;
					if (m_childrenHAlignment == HAlignment.Stretch)
					{
						// Each child in the row widens by an equal share of the row's free width;
						// integer division drops the remainder.
						stretchOffsetX = (widthInitial - colWidth) / (j - i);
					}
					else
					{
						if (m_childrenHAlignment == HAlignment.Right)
							rc.X = (widthInitial - colWidth);
						else if (m_childrenHAlignment == HAlignment.Center)
							rc.X = (widthInitial - colWidth) / 2;
					}

					// and other column(s)
					rc.Y = contentSize.Height;
					rc.Height = maxActualColWidth;
					for (int k = i; k < j; k++)
					{
						UIElement child = this.Children[k];
						if (!child.ElementIsVisible)
							continue;

						int childsWidth = child.EstimatedSize(contentSize).Width;
						rc.Width = childsWidth + stretchOffsetX;

						child.SetWrapPanelPosition(rc);
						rc.X += rc.Width + childHorizontalPadding;
					}

					i = j - 1;

					// The widest row extent becomes the reported content width.
					if (maxActualRowHeight < rc.X)
						maxActualRowHeight = rc.X;
					
					contentSize.Height += maxActualColWidth + childVerticalPadding + + stretchOffsetY;
				}

				// return content size
				contentSize.Width = maxActualRowHeight - childHorizontalPadding;	// maxActualRowHeight + last padding
				contentSize.Height -= childVerticalPadding + stretchOffsetY;	// last padding + strechOffsetXY*rowCount
			}
			return contentSize;
		}

		/// <summary>
		/// Set this members of <see cref="LayoutBehaviorRules"/> that are supposed to different in the <see cref="UIWrapPanel"/> and have to be a same on all children
		/// </summary>
		internal override void SetDefaultChildBehavior(UIElement element)
		{
			// Wrap panel children may always be moved and sized, whatever the orientation.
			element.SetLayoutBehavior(LayoutBehaviorRules.MoveableAndSizeable);
		}

		internal override void InitChildLayout(UIElement element)
		{
			element.m_layout = new ElementLayout(HAlignment.Center, VAlignment.Center, 0, 0, 0, 0, element.Width, element.Height);
		}
	}
}
