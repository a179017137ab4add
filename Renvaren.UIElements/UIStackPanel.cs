using System.ComponentModel;
using System.ComponentModel.Design;
using System.Drawing;
using System.Windows.Forms;
using Renvaren.ComponentModel;

using Renvaren.UIElements.Design;

namespace Renvaren.UIElements
{
	/// <summary>
	/// Represents a standard panel of the specified <see cref="System.Windows.Forms.Orientation"/> that supports UIElements controls as children.
	/// </summary>
	/// <remarks>
	/// Ability to add controls to <see cref="UIStackPanel"/> is hidden intentionally from designer and is possible only by coding.
	/// </remarks>
	[Designer(typeof(UIStackPanelDesigner))]
	public class UIStackPanel : UIPanel
	{
		/// <summary>
		/// Internal use only to initialize the layout properties. 
		/// </summary>
		public UIStackPanel() : base()
		{
			// The flag makes this panel lay itself out again whenever a child's layout changes,
			// since every child's position depends on its predecessors.
			this.SetFlags(ElementInternalFlags.RearrangeOnChildLayoutChanged, true);
		}

		public UIStackPanel(UIScrollView src)
			: base(src)
		{
			this.SetFlags(ElementInternalFlags.RearrangeOnChildLayoutChanged, true);
		}

		/// <summary>
		/// Internal so UIWrapPanel can set its horizontal default directly without running the
		/// property setter, which would reset child behavior and scroll.
		/// </summary>
		internal Orientation m_orientation = Orientation.Vertical;

		/// <summary>
		/// Get or set the space between children of this panel. 
		/// </summary>
		[Category("Layout")]
		public Size ChildrenSpacing
		{
			get {
				return m_childrenSpacing;
			}
			set {
				if (m_childrenSpacing != value) {
					m_childrenSpacing = value;
					Rearrange();
				}
			}
		}
		private Size m_childrenSpacing = Size.Empty;

		/// <summary>
		/// Specifies a layout orientation of children in this panel. Acceptable values are <see cref="Orientation.Vertical">Vertical</see> and <see cref="Orientation.Horizontal">Horizontal</see>
		/// </summary>
		/// <remarks>
		///		<para>
		///			When orientation is set to <see cref="Orientation.Vertical">Vertical</see> (the default value) stretching and moving of children in the layout is disabled.
		///			Only resizing the width inside of panel is enabled for all children. <see cref="UIStackPanel"/> will change the height and
		///			position of children by natural way. Children will be sorted via natural way too.</para>
		///		<para>
		///			When the orientation is set to <see cref="Orientation.Horizontal">Horizontal</see>, the resizing of children width is disabled while the height 
		///			will be accommodated by <see cref="UIStackPanel"/> automatically. In this case, the children can be resized or moved again.
		///		</para>
		/// </remarks>
		public Orientation Orientation
		{
			get {
				return this.m_orientation;
			}
			set {
				if (this.m_orientation != value) {
					// The flag is set before the children are reconfigured, so the panel is
					// flagged for arrangement before the new orientation applies.
					this.SetFlags(ElementInternalFlags.RearrangePanel, true);

					this.m_orientation = value;

					if (this.Children.Count > 0) {
						// set children behavior depending on orientation
						foreach (UIElement child in this.Children)
							this.SetDefaultChildBehavior(child);
					}

					// start from the top
					this.SilentScrollPositionChange(Point.Empty);

					this.Rearrange();
				}
			}
		}

		protected override Size OnRearrange(Size availableSize)
		{
			// A Graphics is created only for the length of the measure pass and disposed right
			// after it.
			using (Graphics g = this.ElementContainer.CreateGraphics())
				return Measure(g, availableSize);
		}

		/// <summary>
		/// Reacts on children changes. Called when positions of children changed or children are hidden/shown
		/// </summary>
		/// <param name="ctrl"></param>
		/// <returns></returns>
		internal override bool ChildPositionChanged(UIElement ctrl)
		{
			// Returning true reports that the change was handled by a full rearrange.
			this.Rearrange();
			return true;
		}

		protected internal override Size Measure(Graphics gx, Size availableSize)
		{
			if (this.Children == null || this.Children.Count == 0)
				return base.Measure(gx, availableSize);

			int width;
			int padding;
			int childSpacing;
			int childWidth;
			int height;
			int childHeight;

			if (this.Orientation == Orientation.Vertical)
			{
				width = availableSize.Width;
				padding = this.m_childrenSpacing.Height;

				// this will result in the width of the panel to be the width of the widest child visible control
				availableSize.Height = 0;

				//evluate the maximnum width of the children
				foreach (UIElement child in this.Children)
				{
					// Hidden children take no space and add no spacing.
					if (!child.ElementIsVisible)
						continue;

					// compute estimated size that respects min and max constraints
					Size ces = child.EstimatedSize(availableSize);

					childWidth = ces.Width;

					if (width < childWidth)
						width = childWidth;
				}

				// A second pass is needed because every child gets the widest width, which is only
				// known after the first pass.
				foreach (UIElement child in this.Children)
				{
					if (!child.ElementIsVisible)
						continue;

					Size ces = child.EstimatedSize(availableSize);

					childHeight = ces.Height;

					child.SetStackPanelPosition(new Rectangle(0, availableSize.Height, width, childHeight), true);

					Rectangle childBounds = child.Bounds;

					// The next child starts below the actual bounds, not the estimate, so
					// constraints applied by SetStackPanelPosition are respected.
					availableSize.Height = childBounds.Bottom + padding;
				}

				// The spacing added after the last child is removed; for three children of height
				// 20 with spacing 5, the Y offset reaches 75 and the result is 70.
				availableSize.Height -= padding;

				// assure that a full size of panel is used
				availableSize.Width = width;
			}
			else
			{
				// The panel height starts at the available height and only grows to fit a taller
				// child.
				height = availableSize.Height;
				childSpacing = this.m_childrenSpacing.Width;

				// this will result in the height of the panel to be the height of the highest child visible control
				availableSize.Width = 0;

				//evluate the maximnum height of the children
				foreach (UIElement child in this.Children)
				{
					if (!child.ElementIsVisible)
						continue;

					Size ceh = child.EstimatedSize(availableSize);

					childHeight = ceh.Height;

					if (height < childHeight)
						height = childHeight;
				}

				// position children
				foreach (UIElement child in this.Children)
				{
					if (!child.ElementIsVisible)
						continue;

					childWidth = child.EstimatedSize(availableSize).Width;

					child.SetStackPanelPosition(new Rectangle(availableSize.Width, 0, childWidth, height), false);
					availableSize.Width = child.Bounds.Right + childSpacing;
				}

				// The trailing spacing is removed the same way as in the vertical branch.
				availableSize.Width -= childSpacing;
				availableSize.Height = height;
			}

			return availableSize;
		}

		internal override void InitChildLayout(UIElement element)
		{
			element.m_layout = new ElementLayout(HAlignment.Center, VAlignment.Center, 0, 0, 0, 0, element.Width, element.Height);
		}

		/// <summary>
		/// Set this members of <see cref="LayoutBehaviorRules"/> that are supposed to different in the <see cref="UIStackPanel"/> and have to be a same on all children
		/// </summary>
		internal override void SetDefaultChildBehavior(UIElement element)
		{
			// Vertical and horizontal stacks give children different sets of layout freedoms; the
			// set is reapplied to every child whenever Orientation changes.
			if (this.m_orientation == Orientation.Vertical)
				element.SetLayoutBehavior(LayoutBehaviorRules.Moveable | LayoutBehaviorRules.VSizeable | LayoutBehaviorRules.HSizeable);
			else
				element.SetLayoutBehavior(LayoutBehaviorRules.Moveable | LayoutBehaviorRules.Movable | LayoutBehaviorRules.Sizeable);
		}
	}
}
