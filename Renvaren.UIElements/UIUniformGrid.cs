using System;
using System.ComponentModel;
using System.Drawing;
using Renvaren.UIElements.Design;

namespace Renvaren.UIElements
{
	/// <summary>
	/// A panel which provides a series of cells where all cells have the same width and the same height.
	/// Each cell can contain one child.
	/// </summary>
	/// <example>
	/// This sample adds two labels to an existing <see cref="UIUniformGrid"/>,
	/// the "labelFirst" would be placed in the first column of the first row,
	/// the "labelSecond" would be placed in the second column of the first row
	/// using this code:
	/// <code>
	/// grid.Add(labelFirst);
	/// grid.Add(labelSecond);
	/// </code>
	/// </example>
	[Designer(typeof(UIUniformGridDesigner))]
	public class UIUniformGrid : UIPanel
	{
		#region Members

		int m_firsColum;

		Thickness m_childPadding = Thickness.Empty;

		Size m_cellSize = Size.Empty;
		int m_colums = 2, m_rows = 2;

		#endregion Members

		#region Initializing
		//***********************************************
		///
		/// <summary>
		/// Initializes a new instance of the UIUniformGrid class.
		/// </summary>
		/// 
		public UIUniformGrid()
		{
			// Children are placed by cell index rather than by their own layout, so a child's
			// layout change does not trigger a rearrange of the grid.
			this.SetFlags(ElementInternalFlags.RearrangeOnChildLayoutChanged, false);
		}

		//***********************************************
		///
		/// <summary>
		/// Initializes a new instance of the UIUniformGrid class by copying another UIScrollView instance.
		/// </summary>
		/// <param name="src">
		/// An uninitialized instance of the object to initialize this instance to.
		/// </param>
		/// 
		public UIUniformGrid(UIScrollView src)
			: base(src)
		{
			this.SetFlags(ElementInternalFlags.RearrangeOnChildLayoutChanged, false);
		}
		#endregion //Initializing

		#region Properties

		#region FirstColum
		///
		/// <summary>
		/// Gets or sets the first column of the grid where new items are placed.
		/// First column is 0.
		/// </summary>
		/// <value>
		/// An <see cref="Int32"/> value that represents the first column of the grid.
		/// The default value is 0.
		/// </value>
		/// <seealso cref="UIUniformGrid.FirstColumn"/>
		/// <exception cref="ArgumentException">Cannot be negative</exception>
		[Category("Layout Grid")]
		public int FirstColumn
		{
			get
			{
				return m_firsColum;
			}

			set
			{
				if (m_firsColum != value)
				{
					if (value < 0)
					{
						throw new ArgumentException("Value must be a positive number.");
					}

					m_firsColum = value;
					this.Rearrange();
				}
			}
		}
		#endregion FirstColum

		#region Colums
		///
		/// <summary>
		/// Gets or sets value that represents the number of columns in the grid.
		/// </summary>
		/// <value>
		/// An <see cref="Int32"/> value that represents the number columns in the grid.
		/// The default value is 2.
		/// </value>
		/// <seealso cref="UIUniformGrid.Columns"/>
		/// <seealso cref="UIUniformGrid.Rows"/>
		/// <exception cref="ArgumentException">Value must be at least 1.</exception>
		[Category("Layout Grid")]
		public Int32 Columns
		{
			get
			{
				return m_colums;
			}

			set
			{
				if (m_colums != value)
				{
					if (value < 1)
					{
						throw new ArgumentException("Value must be a positive number.");
					}

					m_colums = value;
					// Integer division drops the remainder, e.g. a content width of 101 over 2
					// columns gives 50-pixel cells and leaves 1 pixel unused.
					this.m_cellSize.Width = this.ContentSize.Width / m_colums;
					this.Rearrange();
				}
			}
		}
		#endregion Colums

		#region Rows
		///
		/// <summary>
		/// Gets or sets value that represents the number of rows in the grid.
		/// </summary>
		/// <value>
		/// An <see cref="Int32"/> value that represents the number of rows in the grid.
		/// The default value is 2.
		/// </value>
		/// <seealso cref="UIUniformGrid.Rows"/>
		/// <seealso cref="UIUniformGrid.Columns"/>
		/// <exception cref="ArgumentException">Value must be at least 1.</exception>
		[Category("Layout Grid")]
		public Int32 Rows
		{
			get
			{
				return m_rows;
			}

			set
			{
				if (value != m_rows)
				{
					if (value < 1)
					{
						throw new ArgumentException("Value must be a positive number.");
					}

					m_rows = value;
					// Same truncation as for columns; OnRearrange recomputes both cell dimensions
					// from the actual content size anyway.
					this.m_cellSize.Height = this.ContentSize.Height / m_rows;
					this.Rearrange();
				}
			}
		}
		#endregion Rows

		///
		/// <summary>
		/// Gets a value that represents the size of the grid cell.
		/// </summary>
		/// <value>
		/// A <see cref="Size"/> value that represents the size of the cell in grid.
		/// </value>
		public Size CellSize
		{
			get
			{
				return m_cellSize;
			}
		}

		#region CellPadding
		///
		/// <summary>
		/// Gets or sets the <see cref="Thickness"/> value that represents the padding of the grid cell.
		/// </summary>
		/// <value>
		/// A <see cref="Thickness"/> value that represents the cell distance from each other.
		/// </value>
		/// 
		[Category("Layout")]
		public Thickness CellPadding
		{
			get
			{
				return m_childPadding;
			}

			set
			{
				if (m_childPadding != value)
				{
					m_childPadding = value;
					this.Rearrange();
				}
			}
		}

		#endregion CellPadding

		#endregion //Properties

		#region Methods

		internal override void SetDefaultChildBehavior(UIElement element)
		{
			element.SetLayoutBehavior(LayoutBehaviorRules.Sizeable);
		}

		internal override void InitChildLayout(UIElement element)
		{
			// to avoid incorect absolute ChildrenArea	
			//	Keep ChildArea just relative, because UIUniformGrid.GetElementArea and UIUniformGrid.OnRearrange modify it anyway
			element.m_layout = ElementLayout.Empty;
		}

		///
		///<summary>
		///Gets the area that a child <see cref="UIElement"/> occupies in the panel.
		///</summary>
		///<param name="ctrl">
		///A <see cref="UIElement"/> that represents the child element to measure the area that it occupies in this instance.
		///</param>
		///<returns>
		///Area that specifies the area in pixels that the <paramref name="ctrl"/> occupies.
		///</returns>
		protected internal override System.Drawing.Rectangle GetElementArea(UIElement ctrl)
		{
			Size childArea = this.ChildrenArea;

			// A control that is not a child gets Rectangle.Empty, which ChildPositionChanged
			// treats as "not handled".
			int index = this.Children.IndexOf(ctrl);
			if (index >= 0)
			{
				Size itemSize = new Size(
					m_cellSize.Width - m_childPadding.Horizontal,
					m_cellSize.Height - m_childPadding.Vertical);

				// FirstColumn shifts every index, so with 3 columns and FirstColumn 1 the child at
				// index 2 lands in row 1, column 0.
				index += m_firsColum;

				//cell cordinates
				int cellRow = index / m_colums;
				// Counting includes hidden children, so this can differ from OnRearrange, which
				// skips hidden ones when advancing X.
				int cellCol = index % m_colums;

				// The item size is the cell minus the horizontal and vertical padding, which can
				// go negative when the padding is larger than the cell.
				Rectangle newBounds = new Rectangle(0, 0, itemSize.Width, itemSize.Height);

				// cell position relative to panel cell area
				newBounds.X = m_childPadding.Left + cellCol * m_cellSize.Width;
				newBounds.Y = m_childPadding.Top + cellRow * m_cellSize.Height;

				return newBounds;
			}
			return Rectangle.Empty;
		}

		internal override bool ChildPositionChanged(UIElement ctrl)
		{
			Rectangle rc = GetElementArea(ctrl);
			if (!rc.IsEmpty)
			{
				ctrl.SetGridPanelPosition(rc);
				return true;
			}

			return false;
		}

		protected override Size OnRearrange(Size contentSize)
		{
			// Cell size is always taken from the incoming content size before the empty check, so
			// CellSize stays current even with no children.
			m_cellSize = new Size(contentSize.Width / m_colums, contentSize.Height / m_rows);
			if (this.Children == null || this.Children.Count == 0)
			{
				// With no children the grid reports only its own padding as content size.
				return this.Padding.Size;
			}

			int cellWidth = m_cellSize.Width;
			int cellHeight = m_cellSize.Height;

			Rectangle newBounds = new Rectangle(0, m_childPadding.Top, cellWidth - m_childPadding.Horizontal, cellHeight - m_childPadding.Vertical);
			// Only the first row starts at FirstColumn; later rows start at column 0.
			int startCol = m_firsColum;

			int countElements = 0;
			int countChildren = this.Children.Count;

			// Children beyond rows times columns (less FirstColumn) are never positioned by this
			// loop.
			for (int r = 0; r < m_rows && countElements < countChildren; r++)
			{
				newBounds.X = m_childPadding.Left + startCol * cellWidth;
				for (int col = startCol; col < m_colums && countElements < countChildren; col++)
				{
					// A hidden child still uses up a child slot but not a cell: X only advances
					// for visible children, so the next visible one takes its place.
					UIElement element = this.Children[countElements++];

					if (element.ElementIsVisible)
					{
						element.SetGridPanelPosition(newBounds);
						newBounds.X += cellWidth;
					}
				}
				newBounds.Y += cellHeight;
				startCol = 0;
			}

			// The reported size is the whole grid rounded down to full cells, e.g. 3 columns of 33
			// pixels give 99, not the original 100.
			contentSize.Width = cellWidth * m_colums;
			contentSize.Height = cellHeight * m_rows;
			return contentSize;
		}
		#endregion //Methods
	}
}
