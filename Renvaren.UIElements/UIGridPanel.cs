using System;
using System.Collections;
using System.Drawing;
using System.ComponentModel.Design.Serialization;
using System.ComponentModel.Design;
using System.ComponentModel;
using Renvaren.Drawing;
using System.Windows.Forms;
using Renvaren.UIElements.Design;
namespace Renvaren.UIElements
{
	/// <summary>
	/// Layout panel that allows its children to be displayed in individual grid cells
	/// </summary>
	[Designer(typeof(UIGridPanelDesigner), typeof(IDesigner))]
	public class UIGridPanel: UIPanel
	{
		/// <summary>
		/// Column definitions; each entry's m_from/m_to pixel range is filled in by
		/// RecalculateValues.
		/// </summary>
		private GridPositionCollection m_columns;
		private GridPositionCollection m_rows;
		private int m_ctrlIndex;
		/// <summary>
		/// Set when row or column sizes must be recomputed; starts true so the first layout pass
		/// computes them.
		/// </summary>
		private bool m_bRecalculateRowCol = true;
		private Thickness m_childPadding = Thickness.Empty;

		/// <summary>
		/// Constructor
		/// </summary>
		public UIGridPanel(): base()
		{
			// The grid places children by cell, so a child's own layout change does not trigger a
			// rearrange of the panel.
			SetFlags(ElementInternalFlags.RearrangeOnChildLayoutChanged, false);
			m_columns = new GridPositionCollection(this, true);
			m_rows = new GridPositionCollection(this, false);
		}
		/// <summary>
		/// Constructor with copy constructor
		/// </summary>
		/// <param name="src">Source <see cref="UIScrollView"/> object for copy constructor</param>
		public UIGridPanel(UIScrollView src): base(src)
		{
			// Same setup as the default constructor; the copy constructor does not copy rows or
			// columns from the source.
			SetFlags(ElementInternalFlags.RearrangeOnChildLayoutChanged, false);
			m_columns = new GridPositionCollection(this, true);
			m_rows = new GridPositionCollection(this, false);
		}

		/// <summary>
		/// Array of columns
		/// </summary>
		[Category("Layout Grid")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		public GridPositionCollection Columns
		{
			get { return m_columns;}
		}
		/// <summary>
		/// Array of rows
		/// </summary>
		[Category("Layout Grid")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		public GridPositionCollection Rows
		{
			get { return m_rows;}
		}
		/// <summary>
		/// Add one row with automatic size
		/// </summary>
		public void AddRow()
		{
			Rows.Add(new GridLinePosition(0));
		}
		/// <summary>
		/// Add one row with given size
		/// </summary>
		/// <param name="height">Row height</param>
		/// <param name="percentage">If false, height is in pixels and if true in percents</param>
		public void AddRow(double height, bool percentage)
		{
			// Pixel sizes are truncated to int, which makes the entry Absolute; the double
			// overload makes it Relative (percent). A value of 0 means automatic size.
			if(percentage) Rows.Add(new GridLinePosition(height));
			else Rows.Add(new GridLinePosition((int)height));
		}
		/// <summary>
		/// Add one column with automatic size
		/// </summary>
		public void AddColumn()
		{
			Columns.Add(new GridLinePosition(0));
		}
		/// <summary>
		/// Add one column with given size
		/// </summary>
		/// <param name="width">Column width</param>
		/// <param name="percentage">If false, width is in pixels and if true in percents</param>
		public void AddColumn(double width, bool percentage)
		{
			if(percentage) Columns.Add(new GridLinePosition(width));
			else Columns.Add(new GridLinePosition((int)width));
		}
		/// <summary>
		/// Show or hide column
		/// </summary>
		/// <param name="col">Column index</param>
		/// <param name="bShow">true for show, false for hide</param>
		/// <returns>True if layout changed</returns>
		public bool ShowColumn(int col, bool bShow)
		{
			// Out-of-range indexes and unchanged visibility are ignored without recalculating.
			if(col>=0 && col<m_columns.Count && m_columns[col].Visible!=bShow)
			{
				m_columns[col].Visible = bShow;
				// The flag has to be set first, because RecalculateColumnRowValues does nothing
				// while it is false.
				m_bRecalculateRowCol = true;
				RecalculateColumnRowValues(true);
			}
			return false;
		}
		/// <summary>
		/// Show or hide row
		/// </summary>
		/// <param name="row">Row index</param>
		/// <param name="bShow">true for show, false for hide</param>
		/// <returns>True if layout changed</returns>
		public bool ShowRow(int row, bool bShow)
		{
			// Out-of-range indexes and unchanged visibility are ignored without recalculating.
			if(row>=0 && row<m_rows.Count && m_rows[row].Visible!=bShow)
			{
				m_rows[row].Visible = bShow;
				m_bRecalculateRowCol = true;
                RecalculateColumnRowValues(true);
			}
			return false;
		}
		/// <summary>
		/// Child padding (padding of each cell of the grid
		/// </summary>
		[Category("Layout")]
		public Thickness CellPadding
		{
			get { return m_childPadding;}
			set
			{
				// Children are repositioned only when layout is not suspended; the new padding is
				// applied on their next position update.
				if(m_childPadding!=value)
				{
					m_childPadding = value;
					if(!IsLayoutSuspended)
						foreach(UIElement el in Children)
							ChildPositionChanged(el);
				}
			}
		}
		/// <summary>
		/// Get cell position and span for selected control
		/// </summary>
		/// <param name="ctrl"></param>
		/// <returns>Grid location</returns>
		public GridLocation GetGridPosition(UIElement ctrl)
		{
			if(ctrl != null)
				return ctrl.GridLocation;
			else
				return GridLocation.Empty;
		}
		/// <summary>
		/// Only Absolute (pixel) lines are scaled; percentages and automatic lines already follow
		/// the panel size.
		/// </summary>
		internal override void Scale(SizeF factor, BoundsSpecified specified)
		{
			foreach(GridLinePosition pos in m_columns)
				if(pos.ValueType == GridLineValueType.Absolute)
					pos.Value = pos.Value * factor.Width;
			foreach(GridLinePosition pos in m_rows)
				if(pos.ValueType == GridLineValueType.Absolute)
					pos.Value = pos.Value * factor.Height;
			base.Scale (factor, specified);
		}
		/// <summary>
		/// Set cell position and span for selected control
		/// </summary>
		/// <param name="ctrl"></param>
		/// <param name="col">Column of the cell containing top-left corner of the control</param>
		/// <param name="row">Row of the cell containing top-left corner of the control</param>
		public void SetGridPosition(UIElement ctrl, int col, int row)
		{
			SetGridPosition(ctrl, col, row, 1, 1);

		}
		/// <summary>
		/// Set cell position and span for selected control
		/// </summary>
		/// <param name="ctrl"></param>
		/// <param name="col">Column of the cell containing top-left corner of the control</param>
		/// <param name="row">Row of the cell containing top-left corner of the control</param>
		/// <param name="colSpan">Width of the control in grid cells</param>
		/// <param name="rowSpan">Height of the control in grid cells</param>
		public void SetGridPosition(UIElement ctrl, int col, int row, int colSpan, int rowSpan)
		{
			SetGridPosition(ctrl, new GridLocation(col, row, colSpan, rowSpan));
		}
		/// <summary>
		/// Set cell position and span for selected control
		/// </summary>
		/// <param name="ctrl">Child element</param>
		/// <param name="gridLocation">New grid location</param>
		public void SetGridPosition(UIElement ctrl, GridLocation gridLocation )
		{
			if(ctrl != null)
				ctrl.GridLocation = gridLocation;
		}
		
		/// <summary>
		/// Recomputes line positions only if they are marked dirty, then places the child unless it
		/// is a template. Returns false while layout is suspended.
		/// </summary>
		internal bool UpdateGridPosition(UIElement ctrl)
		{
			if(!IsLayoutSuspended)
			{
                RecalculateColumnRowValues(false);
				if(!ctrl.IsTemplate)
					return this.ChildPositionChanged(ctrl);
			}
			return false;
		}
		/// <summary>
		/// Returns the child's cell rectangle inside ChildrenArea, inset by CellPadding on every
		/// side. With no rows or no columns, that axis spans the whole area.
		/// </summary>
		protected internal override Rectangle GetElementArea(UIElement ctrl)
		{
			GridLocation gridLocation = ctrl.GridLocation;
			Size size = ChildrenArea;
			int x=0,y=0;
			int w, h;
			// colCount holds the row count and rowCount holds the column count; each is used only
			// with its matching axis below.
			int colCount = Rows.Count;
			int rowCount = Columns.Count;
            if(m_bRecalculateRowCol)
                RecalculateColumnRowValues(true);

			// calculate width and location
			if(rowCount>0)
			{
				// This changes only the local copy; the child's stored GridLocation keeps the
				// negative value.
				if(gridLocation.Column<0)
					gridLocation.Column = 0;
				// A start column past the last column gives Rectangle.Empty, which hides the
				// child's area.
				if(gridLocation.Column>=rowCount)	// location out of scope
					return Rectangle.Empty;
				// Index of the last spanned column. If the span runs past the grid, the cell
				// stretches to the full area width. For example, column 1 with span 3 in a
				// 2-column grid reaches size.Width.
				int gccol = gridLocation.Column + gridLocation.ColumnSpan - 1;
				x = m_columns[gridLocation.Column].m_from;
				// w is the right edge, not the width; the width is computed as w - x in the
				// return.
				w = gccol >= rowCount ? size.Width : m_columns[gccol].m_to;
			}
			else
				w = size.Width;
			// calculate height and location
			if(colCount>0)
			{
				if(gridLocation.Row<0)
					gridLocation.Row = 0;
				if(gridLocation.Row >= colCount) // location out of scope
					return Rectangle.Empty;
				// Index of the last spanned row. If the span runs past the grid, the cell
				// stretches to the full area height.
				int grow = gridLocation.Row + gridLocation.RowSpan - 1;
				y = m_rows[gridLocation.Row].m_from;
				h = grow >= colCount ? size.Height : m_rows[grow].m_to;
			}
			else
				h = size.Height;
			// Padding example: cell 0..100 with Left=Right=5 gives x+5 and width 90.
			return new Rectangle(x + m_childPadding.Left, y + m_childPadding.Top,
				w-x - m_childPadding.Horizontal, h-y - m_childPadding.Vertical);
		}
		internal override bool ChildPositionChanged(UIElement ctrl)
		{
			Rectangle r = GetElementArea(ctrl);
			ctrl.SetGridPanelPosition(r);
			return true;
		}
		#region Private Members
		/// <summary>
		/// Does nothing unless the flag is set. While layout is suspended it only raises
		/// LayoutUpdated, so the work is deferred.
		/// </summary>
		private void RecalculateColumnRowValues(bool bRecalculateChildren)
		{
			if(m_bRecalculateRowCol)
			{
				if(!IsLayoutSuspended)
				{
					Size documentSize = Size.Empty;
					Size wsize = ChildrenArea;
					// The flag is cleared before the recalculation so that re-entrant calls from
					// SetDocument or child updates return at once.
					m_bRecalculateRowCol = false;
					// Rows use the height and columns use the width. The sums become the document
					// size, which can exceed the visible area.
					documentSize.Height = RecalculateValues(m_rows, wsize.Height);
					documentSize.Width = RecalculateValues(m_columns, wsize.Width);
					// Touch scrolling follows whichever axes overflow the visible area, but only
					// when SetDocument reports that a reset is needed.
					bool bResetScroll = SetDocument(documentSize);
					if(bResetScroll)
					{
						ScrollDirection dScroll = ScrollDirection.None;
						if(documentSize.Width>wsize.Width && documentSize.Height>wsize.Height)
							dScroll = ScrollDirection.BothSingle;
						else if(documentSize.Width>wsize.Width)
							dScroll = ScrollDirection.Horizontal;
						else if(documentSize.Height>wsize.Height)
							dScroll = ScrollDirection.Vertical;
						TouchScrollDirection = dScroll;
					}
					if(bRecalculateChildren)
						foreach(UIElement el in Children)
							this.ChildPositionChanged(el);
				}
				else
					SetFlags(ElementInternalFlags.LayoutUpdated, true);
			}
		}
		/// <summary>
		/// Converts line definitions into cumulative pixel ranges and returns the total extent.
		/// Example: size 300, one 100 px line, one 50% line and two automatic lines give 100 + 100
		/// + 50 + 50 = 300.
		/// </summary>
		private int RecalculateValues(GridPositionCollection values, int size)
		{
			// An empty collection yields 0, so that axis has no document extent.
			if(values.Count==0)
				return 0;
			int autoSize=0;
			int fixedSum=0;
			double knownSum = 0;
			double scale = 1;

			//calctotal space		
			for (int i=0; i<values.Count;i++) 
			{
				GridLinePosition cs = (GridLinePosition)values[i];
				// Hidden lines take no space. The first pass sums percentages, counts automatic
				// lines and totals fixed pixels.
				if(cs.m_visible)
				{
					cs.m_to = 0;
					if (cs.ValueType == GridLineValueType.Relative) //percents
						knownSum += cs.Value;
					else if (cs.Value == 0) //auto
						autoSize++;
					else          
					{
						//fixed size or total at  once;   
						cs.m_to = (int)cs.Value;
						fixedSum += cs.m_to;
						// Writes the entry back; GridLinePosition is a reference type (the indexer
						// can return null), so this stores the same object.
						values[i] = cs;
					}
				}
			}
			//fill knob (reserve space for auto)
			int autoWidth = size - fixedSum;
			int autoProsSize = 0;
			int autoZbytekCount = 0;

			// Fixed lines larger than the area leave 0 for percent and automatic lines, which then
			// get zero size.
			if (autoWidth < 0)
				autoWidth = 0;
			else
			{
				// Percentages totalling more than 100 are scaled down proportionally. For example,
				// 150% total gives scale 2/3, so each share is cut by a third.
				if(knownSum>100)
					scale = 100 / knownSum;
				if(autoSize>0)
				{            
					// Automatic lines share whatever the percentages leave of the non-fixed space.
					// Example: autoWidth 200 at 50% gives 100 px, split 50/50 between two
					// automatic lines.
					var rem = (autoWidth * (100 - knownSum * scale)); 
					double autoTotalWidthProc = rem / 100; 
					autoProsSize = (int)autoTotalWidthProc / autoSize;  
					// The last automatic line gets the rounding remainder. For example, 100 px
					// over 3 lines gives 33, 33, 34.
					autoZbytekCount = (int)autoTotalWidthProc - (autoSize - 1) * autoProsSize;
				}
			}
			//fill known
			int offset = 0;
			for (int i=0; i<values.Count; i++) 
			{
				GridLinePosition cs = (GridLinePosition)values[i];
				//fill Proc-based
				if(cs.m_visible)
				{
					if (cs.ValueType == GridLineValueType.Relative)
					{
						double tmp = (double)(autoWidth * cs.Value) * scale; 
						// A percent line's share is taken from the space left after fixed lines,
						// not from the whole size.
						cs.m_to = (int)(tmp / 100);
					}
					else if (cs.Value == 0) //auto
					{
						//fill auto
						autoSize--; 
						// autoSize counts down, so only the final visible automatic line receives
						// autoZbytekCount.
						cs.m_to = autoSize > 0 ? autoProsSize : autoZbytekCount;
					}
					// Ranges are cumulative: m_from is the previous line's end and m_to is its own
					// end.
					cs.m_from = offset;
					cs.m_to += offset;
					offset = cs.m_to;
					values[i] = cs;
				}
				else
				{
					// A hidden line gets a zero-width range at the current offset.
					cs.m_from = offset;
					cs.m_to = offset;
				}
			}
			return offset;
		}
		#endregion
		/// <summary>
		/// Create typed element collection
		/// </summary>
		/// <returns>Typed element collection</returns>
		protected override UIElement.UIElementCollection CreateElementCollection()
		{
			return new UIGridPanelElementCollection(this);
		}
		/// <summary>
		/// Get list of child controls
		/// </summary>
		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		public new UIGridPanelElementCollection Children
		{
			get { return (UIGridPanelElementCollection) base.Children; }
		}
		/// <summary>
		/// Rearrange rectangleGrid and rectangleFrame if needed.
		/// </summary>
		/// <param name="contentSize">New size of content (client) area</param>
		/// <returns>New document size</returns>
		protected override Size OnRearrange(Size contentSize)
		{
			// With no rows or no columns nothing is laid out, and the document size is empty.
			if(Columns == null || Columns.Count == 0 || Rows == null || Rows.Count == 0)
				return Size.Empty;
			RecalculateColumnRowValues(true);
			return DocumentSize;
		}
		/// <summary>
		/// Called afeter document size was changed
		/// </summary>
		protected override void OnDocumentMinSizeChanged()
		{
			// Marks the lines dirty only; the recomputation happens on the next layout pass.
			m_bRecalculateRowCol = true;
			base.OnDocumentMinSizeChanged ();
		}
		/// <summary>
		/// Called when some layout properties were changed or button changed style
		/// </summary>
		protected internal override void OnLayoutUpdated()
		{
			m_bRecalculateRowCol = true;
			RecalculateColumnRowValues(true);
			base.OnLayoutUpdated ();
		}
		/// <summary>
		/// Called after this control was resized
		/// </summary>
		/// <param name="newCtrlSize">New control size</param>
		protected override void OnResize(Size newCtrlSize)
		{
			// The base resize runs before the recomputation, so ChildrenArea already reflects the
			// new size.
			m_bRecalculateRowCol = true;
			base.OnResize (newCtrlSize);
			RecalculateColumnRowValues(true);
		}
		/// <summary>
		/// Set default layout behavior for child element
		/// </summary>
		/// <param name="element">Child element</param>
		internal override void SetDefaultChildBehavior(UIElement element)
		{
			element.SetLayoutBehavior(LayoutBehaviorRules.Sizeable);
		}
		/// <summary>
		/// Initialize child element layout
		/// </summary>
		/// <param name="element">Child element</param>
		internal override void InitChildLayout(UIElement element)
		{
			element.m_layout = ElementLayout.Empty;
		}
		/// <summary>
		/// Called after control was added
		/// </summary>
		/// <param name="e">event parameters</param>
		protected internal override void OnControlAdded(UIElementEventArgs e)
		{
			// Children added without a location are placed in row-major order. For example, with 3
			// columns, element index 4 goes to column 1, row 1. With no columns, each element gets
			// its own row.
			if(e.Element != null && e.Element.GridLocation == GridLocation.Empty)
			{
				int cols = m_columns.Count;
				if(cols > 0)
				{
					int col = m_ctrlIndex%cols;
					int row = m_ctrlIndex/cols;
					e.Element.GridLocation = new GridLocation(col, row);
				}
				else
					e.Element.GridLocation = new GridLocation(0, m_ctrlIndex);
			}

			// Incremented for every added child, including those that already have a location.
			m_ctrlIndex++;
			base.OnControlAdded (e);
		}
		/// <summary>
		///  Called after control was removed
		/// </summary>
		/// <param name="e">event parameters</param>
		protected internal override void OnControlRemoved(UIElementEventArgs e)
		{
			m_ctrlIndex--;			
			base.OnControlRemoved (e);
		}

		/// <summary>
		/// Called when position (column or row) was added
		/// </summary>
		/// <param name="pos">Position that was added</param>
		/// <param name="isColumn">True if position was added to Columns, false if to Rows</param>
		protected virtual void OnPositionAdded(GridLinePosition pos, bool isColumn)
		{
            // Any change to the line collection forces a full recomputation and repositions all
            // children.
            m_bRecalculateRowCol = true;
            RecalculateColumnRowValues(true);
		}
		/// <summary>
		/// Called when position (column or row) was removed
		/// </summary>
		/// <param name="pos">Position that was removed</param>
		/// <param name="isColumn">True if position was removed from Columns, false if from Rows</param>
		protected virtual void OnPositionRemoved(GridLinePosition pos, bool isColumn)
		{
            m_bRecalculateRowCol = true;
            RecalculateColumnRowValues(true);
		}
        private void OnPositionReset(bool m_isColumn)
        {
            m_bRecalculateRowCol = true;
            RecalculateColumnRowValues(true);
        }
		#region Classes
		/// <summary>
		/// Non-UI position of one grid line (column or row)
		/// </summary>
		public class GridPositionCollection : CollectionBase
		{
			private UIGridPanel m_owner;
			private bool m_isColumn;

			/// <summary>
			/// Constructor
			/// </summary>
			/// <param name="owner">Control that owns this collection</param>
			/// <param name="isColumn"></param>
			public GridPositionCollection(UIGridPanel owner, bool isColumn)
			{
				m_isColumn = isColumn;
				m_owner = owner;
			}
			/// <summary>
			/// Add grid defintion to this collection
			/// </summary>
			/// <param name="value"></param>
			/// <returns></returns>
			public int  Add(GridLinePosition value)
			{
				return List.Add(value);
			}
			/// <summary>
			/// Insert grid defintion to this collection to seleted index
			/// </summary>
			/// <param name="index">Index to insert</param>
			/// <param name="value">Grid defintion</param>
			/// <returns></returns>
			public void  Insert(int index, GridLinePosition value)
			{
				List.Insert(index, value);
			}
			/// <summary>
			/// Remove grid defintion to this collection
			/// </summary>
			/// <param name="value">Grid definition that should be removed</param>
			/// <returns></returns>
			public void  Remove(GridLinePosition value)
			{
				List.Remove(value);
			}
			/// <summary>
			/// Check if selected grid definition is contained in this collection
			/// </summary>
			/// <param name="value"></param>
			public bool  Contains(GridLinePosition value)
			{
				return List.Contains(value);
			}
			/// <summary>
			/// Index of selected grid definition in this collection
			/// </summary>
			/// <param name="value">Grid definition that should be searched for</param>
			/// <returns></returns>
			public int IndexOf(GridLinePosition value)
			{
				return List.IndexOf(value);
			}
			/// <summary>
			/// Indexer
			/// </summary>
			/// <param name="index">Index</param>
			/// <returns></returns>
			public GridLinePosition this[int index]
			{
				// Out-of-range indexes return null on get and are ignored on set, instead of
				// throwing.
				get { if(index>=0 && index<List.Count) return (GridLinePosition) InnerList[index];  return null;}
				set {if(index>=0 && index<List.Count) List[index] = value;}
			}
			/// <summary>
			/// Called after one grid definition was inserted
			/// </summary>
			/// <param name="index">inserted index</param>
			/// <param name="value">inserted value</param>
			protected override void OnInsertComplete (int index, object value)
			{
				// Each notification tells the owner whether it concerns columns or rows.
				m_owner.OnPositionAdded(value as GridLinePosition, m_isColumn);
				base.OnInsertComplete (index, value);
			}
			/// <summary>
			/// Called before one grid definition was removed
			/// </summary>
			/// <param name="index">Removed index</param>
			/// <param name="value">Removed value</param>
			protected override void OnRemoveComplete (int index, object value)
			{
				m_owner.OnPositionRemoved(value as GridLinePosition, m_isColumn);

				base.OnRemoveComplete (index, value);
			}
			protected override void OnClearComplete()
			{
				m_owner.OnPositionReset(m_isColumn);
				base.OnClearComplete ();
			}
		}
		#endregion
		/// <summary>
		/// List children of <see cref="T:Renvaren.UIElements.UIGridPanel"/> control
		/// </summary>
        [DesignerSerializer(typeof(UIGridPanelElementCollectionCodeDomSerializer), typeof(CodeDomSerializer))]
		public class UIGridPanelElementCollection : UIElement.UIElementCollection
		{
			/// <summary>
			/// Constructor
			/// </summary>
			/// <param name="parent">Parent control</param>
			public UIGridPanelElementCollection(UIGridPanel parent)
				: base(parent){}
			/// <summary>
			/// Add child element
			/// </summary>
			/// <param name="value">Element to add</param>
			/// <returns>Index of added element</returns>
			public override int Add(UIElement value)
			{
				// Add without coordinates puts the element in cell (0,0) with span 1x1.
				return Add(value, 0,0);
			}
			/// <summary>
			/// Add child element to selected grid
			/// </summary>
			/// <param name="value">Element to add</param>
			/// <param name="col">Grid column</param>
			/// <param name="row">Grid row</param>
			/// <returns>Index of added element</returns>
			public int Add(UIElement value, int col, int row)
			{
				return Add(value, col, row, 1, 1);
			}
			/// <summary>
			/// Add child element to selected grid
			/// </summary>
			/// <param name="value">Element to add</param>
			/// <param name="col">Grid column</param>
			/// <param name="row">Grid row</param>
			/// <param name="colSpan">Column span</param>
			/// <param name="rowSpan">Row span</param>
			/// <returns>Index of added element</returns>
			public int Add(UIElement value, int col, int row, int colSpan, int rowSpan)
			{
				return Add(value, new GridLocation(col, row, colSpan, rowSpan));
			}
			public int Add(UIElement value, GridLocation location)
			{
				// The location is set after the base Add. OnControlAdded may already have assigned
				// an automatic location, and this overwrites it.
				int index = base.Add (value);
				value.GridLocation = location;
				return index;
			}
			/// <summary>
			/// Get cell position and span for selected control
			/// </summary>
			/// <param name="ctrl"></param>
			/// <returns>Grid location</returns>
			public GridLocation GetGridPosition(UIElement ctrl)
			{
				if(ctrl != null)
					return ctrl.GridLocation;
				else
					return GridLocation.Empty;
			}
			/// <summary>
			/// Set cell position and span for selected control
			/// </summary>
			/// <param name="ctrl">Child element</param>
			/// <param name="gridLocation">New grid location</param>
			public void SetGridPosition(UIElement ctrl, GridLocation gridLocation)
			{
				if(ctrl != null)
					ctrl.GridLocation = gridLocation;
			}
		}
	}
}
