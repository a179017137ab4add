/*
 * Keeps a lazily filled cache of variable row heights for a list view and turns scroll positions
 * into the rows to lay out, draw and hit-test. DynamicRowsList stores unpadded heights in a short
 * array and measures a row through the list view's MeasureTemplateHeight only on a cache miss. It
 * also keeps two cached rows: the first visible row, which is the starting point for the next
 * scroll lookup, and a last row whose position plus height gives the document height.
 * CalculateDraw fills a ListViewInfo and a ListViewDrawInfo, and GetCellBounds and
 * GetRowAtPosition then work from that ListViewInfo. Reset, GetRowHeight and the measuring methods
 * index m_rowInfo directly, so a count change or a first draw must have created it before they are
 * called. The file also holds two event-argument classes, a designer grab-handle glyph and
 * OptionPage.
 */
using System;
using System.Collections.ObjectModel;
using System.ComponentModel.Design;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using System.Drawing.Drawing2D;
using Renvaren.UIElements.Themes;
using Renvaren.UIElements.Effects;

namespace Renvaren.UIElements
{
	/// <summary>
	/// One row in document coordinates: its index, the Y of its top edge and its height including
	/// vertical cell padding; Index -1 marks an unset record.
	/// </summary>
	struct ListRowInfo
	{
		public static ListRowInfo Empty = new ListRowInfo(-1);

		public int Index;
		public int Position;
		public int Height;

		public ListRowInfo(int c)
		{
			Index = c;
			Position = 0;
			Height = 0;
		} // ctor
	} // stuct ListRowInfo

	/// <summary>
	/// Visible row range: StartLogPos is the first row's top in document coordinates, while
	/// StartViewPos and EndViewPos are where the first row starts and the last row ends on screen.
	/// </summary>
	struct ListViewInfo
	{
		public static ListViewInfo Empty = new ListViewInfo(0);

		public int StartIndex;
		public int EndIndex;
		public int StartLogPos;
		public int StartViewPos;
		public int EndViewPos;

		public ListViewInfo(int i)
		{
			StartIndex = i;
			StartViewPos = StartLogPos = 0;
			EndIndex = 0;
			EndViewPos = 0;
		} // ctor

		/// <summary>
		/// Offset moves document and screen positions together; OffsetView moves only the screen
		/// ones, keeping StartLogPos valid for GetCellBounds and GetRowAtPosition.
		/// </summary>
		public void Offset(int offset)
		{
			StartLogPos += offset;
			StartViewPos += offset;
			EndViewPos += offset;
		}
		public void OffsetView(int offset)
		{
			StartViewPos += offset;
			EndViewPos += offset;
		}
	} // stuct ListViewInfo

	/// <summary>
	/// StartClipPos and EndClipPos bound the area to repaint; CalculateDraw puts into
	/// StartDrawIndex and StartDrawPos the first row that reaches StartClipPos and that row's
	/// screen position.
	/// </summary>
	struct ListViewDrawInfo
	{
		public int StartDrawIndex;
		public int StartDrawPos;
		public int StartClipPos;
		public int EndClipPos;
		public bool CanScrollInLoop;
		
		public ListViewDrawInfo(int minPos, int maxPos)
		{
			StartClipPos = minPos;
			EndClipPos = maxPos;
			StartDrawIndex = 0;
			StartDrawPos = 0;
			CanScrollInLoop = false;
		} // ctor
		
		/// <summary>
		/// True when the template overlaps the clip range horizontally; a template whose edge only
		/// touches StartClipPos or EndClipPos counts as outside.
		/// </summary>
		public bool InClipHArea(UIControl template)
		{
			Rectangle bounds = template.Bounds;
			return (bounds.Right > StartClipPos && bounds.Left < EndClipPos);
		}
	} // struct ListViewDrawInfo

	class DynamicRowsList
	{
		const int ArrayBlock = 100;
		UIBaseListView m_listView;

		public DynamicRowsList(UIBaseListView listView)
		{
			m_listView = listView;
		} // ctor

		/// <summary>
		/// A value of 0 means the row is not measured yet; measured heights are cast to short when
		/// stored.
		/// </summary>
		short[] m_rowInfo;// heights of rows
		
		/// <summary>
		/// Count changes resize the cache and drop both cached rows, while moves and edits
		/// re-measure only the rows involved and keep all other heights.
		/// </summary>
		public void OnDataChanged(System.ComponentModel.ListChangedType changeType, int newIndex, int oldIndex)
		{
			switch (changeType)
			{
				case System.ComponentModel.ListChangedType.Reset:
				case System.ComponentModel.ListChangedType.ItemAdded:
				case System.ComponentModel.ListChangedType.ItemDeleted:
					OnItemCountChanged();
					break;
				case System.ComponentModel.ListChangedType.ItemMoved:
					Reset (newIndex);
					Reset (oldIndex);
					break;
				case System.ComponentModel.ListChangedType.ItemChanged:
					Reset (newIndex);
					break;
			}
		} // OnDataChanged

		private void OnItemCountChanged()
		{
			int count = m_listView.DataObjectCount;
			m_lastRow = ListRowInfo.Empty;
			m_firstVisibleRow = ListRowInfo.Empty;

			// Rounds up to the next whole block above count, for example 0 → 100, 99 → 100 and 100
			// → 200, so a count that is a whole number of blocks still gets spare slots.
			count = (count/ArrayBlock+1)*ArrayBlock;
			if (count == 0 || m_rowInfo == null)
				m_rowInfo = new short[count];
			else
			{
				// The array only grows, and measured heights keep their indexes; when the count
				// shrinks the larger array stays as it is.
				int len = m_rowInfo.Length;
				if (count > len)
				{
					short[] newInfo = new short [count];
					Array.Copy(m_rowInfo, 0, newInfo, 0, len);
					m_rowInfo = newInfo;
				}
			}
		} // OnItemCountChange
		/// <summary>
		/// Clears one row's height and, when it had been measured, measures it again at once; a
		/// changed height moves the cached rows below it by the difference, corrects the document
		/// height when the last row is cached, and repaints.
		/// </summary>
		public void Reset(int row)
		{
			if (row >= 0 && row < m_rowInfo.Length)
			{
				short oldHeight = m_rowInfo[row];
				// Dropping the last-row cache for the selected row skips the height correction
				// below; the next CalculateDraw near the list end recomputes the last row instead.
				if (row == m_listView.SelectedIndex)
					m_lastRow.Index = -1;

				m_rowInfo[row] = 0;

				// A row that was never measured has added nothing to any cached position, so
				// clearing its slot is enough.
				if (oldHeight > 0)
				{
					using (Graphics gx = m_listView.ElementContainer.CreateGraphics())
					{
						int newHeight = CalculateRowHeight(gx, null, row);
						if (oldHeight != newHeight)
						{	
							// oldHeight has no padding, so padding is added only after the
							// comparison; with old 20, new 30 and padding 4, a later first row
							// moves by -24 then +34, so +10 in all.
							newHeight += m_listView.CellPadding.Vertical;
							if (m_firstVisibleRow.Index > row)
							{
								m_firstVisibleRow.Position -= oldHeight + m_listView.CellPadding.Vertical;
								m_firstVisibleRow.Position += newHeight;
							}
							else if (m_firstVisibleRow.Index == row)
							{
								m_firstVisibleRow.Height = newHeight;
							}
							// The total document height is corrected only while the last-row cache
							// reaches the last row.
							if (m_lastRow.Index == m_listView.DataObjectCount - 1)
							{
								if (row < m_lastRow.Index)
								{
									m_lastRow.Position -= oldHeight + m_listView.CellPadding.Vertical;
									m_lastRow.Position += newHeight;
								}
								else
								{
									m_lastRow.Height = newHeight;
								}
								m_listView.CorrectDocumentHeight(m_lastRow.Position + m_lastRow.Height);
							}
							m_listView.InvalidateContent();
						}
					}
				}
			}
		} // Reset(int row)

		/// <summary>
		/// Returns the cached unpadded height without measuring; 0 for an index outside the array
		/// or a row not yet measured.
		/// </summary>
		public int GetRowHeight(int iIndex)
		{
			if (iIndex < 0 || iIndex >= m_rowInfo.Length) return 0;

			return m_rowInfo[iIndex];
		} // GetRowHeight
		
		/// <summary>
		/// The row is measured only on a cache miss; tmp is handed to MeasureTemplateHeight
		/// unchanged.
		/// </summary>
		public int CalculateRowHeight(Graphics gx, UIControl tmp, int iIndex)
		{
			if (iIndex < 0 || iIndex >= m_rowInfo.Length) return 0;

			if (m_rowInfo[iIndex] == 0)
			{
				m_rowInfo[iIndex] = (short)m_listView.MeasureTemplateHeight(gx, tmp, iIndex);
			}

			return m_rowInfo[iIndex];
		} // CalculateRowHeight

		/// <summary>
		/// Sums padded heights over the inclusive range iFirst..last, clamped to the array; an
		/// empty range returns 0. For heights 20, 30, 25 and padding 4 the sum is 24 + 34 + 29 =
		/// 87.
		/// </summary>
		public int CalculateRowHeight(ref Graphics gx, int iFirst, int last, int paddingH)
		{
			int sum = 0;
			if (iFirst < 0) iFirst = 0;
			if (last >= m_rowInfo.Length)
				last = m_rowInfo.Length - 1;

			while (iFirst <= last)
			{
				if (m_rowInfo[iFirst] == 0)
				{
					// A Graphics is created only when a row needs measuring and is handed back
					// through gx, so one context serves several calls and the caller must dispose
					// it.
					if (gx == null)
						gx = m_listView.ElementContainer.CreateGraphics();
					m_rowInfo[iFirst] = (short)m_listView.MeasureTemplateHeight(gx, null, iFirst);
				}

				sum += m_rowInfo[iFirst] + paddingH;
				++iFirst;
			}

			return sum;
		} // CalculateRowHeight

		/// <summary>
		/// Rows outside rowInfo's range get an estimated position of index * CellSize.Height, as if
		/// all rows had the same height; rows inside it get an exact position summed from
		/// StartLogPos.
		/// </summary>
		public Rectangle GetCellBounds(int iIndex, ref ListViewInfo rowInfo)
		{
			Size cs = m_listView.CellSize;

			int pos;

			if (iIndex < rowInfo.StartIndex  || iIndex > rowInfo.EndIndex)
				pos = iIndex*cs.Height;
			else
			{
				// A row inside the cached range but past the data has no bounds.
				if (iIndex >= m_listView.DataObjectCount)
					return Rectangle.Empty;

				Graphics gx = null;
				Thickness padding = m_listView.CellPadding;
				int paddingH = padding.Vertical;
				pos = rowInfo.StartLogPos;
				pos += CalculateRowHeight(ref gx, rowInfo.StartIndex, iIndex - 1, paddingH);
				// The cell's own height is taken without padding, so it passes 0 for paddingH.
				cs.Height = CalculateRowHeight(ref gx, iIndex, iIndex, 0);
				if (gx != null)
					gx.Dispose();
			}

			// The rectangle is in document coordinates: X is Padding.Left, Y is the row position
			// plus Padding.Top, and the right and bottom padding are taken off the width and
			// height.
			return new Rectangle(m_listView.Padding.Left, pos + m_listView.Padding.Top, 
				cs.Width - m_listView.Padding.Right, cs.Height - m_listView.Padding.Bottom);
		} // GetCellBounds

		/// <summary>
		/// Walks from rowInfo.Index to the last row and leaves rowInfo on the last row, so Position
		/// + Height is the document height; row rowInfo.Index is read before count is checked, so
		/// it must be a valid row.
		/// </summary>
		public void CalculateToEnd(ref ListRowInfo rowInfo, int count)
		{
			using(Graphics gx = m_listView.ElementContainer.CreateGraphics())
			{
				int paddingH = m_listView.CellPadding.Vertical;
				int i = rowInfo.Index;

				do
				{
					if (m_rowInfo[i] == 0)
					{
						m_rowInfo[i] = (short)m_listView.MeasureTemplateHeight(gx, null, i);
					}
					rowInfo.Height = m_rowInfo[i] + paddingH;
					rowInfo.Index = i;
					i = i+1;
					// The loop stops before adding the height, so Position ends at the top of the
					// last row, not its bottom.
					if (i >= count) break;
					rowInfo.Position += rowInfo.Height;
				} while(true);
			}
		} // CalculateToEnd

		/// <summary>
		/// m_firstVisibleRow is the row found by the last scroll lookup; m_lastRow is Empty until
		/// CalculateToEnd has filled it with the last row.
		/// </summary>
		ListRowInfo m_firstVisibleRow = ListRowInfo.Empty;
		ListRowInfo m_lastRow = ListRowInfo.Empty;

		/// <summary>
		/// Returns the index of the row at scrollPos and stores that row in m_firstVisibleRow; a
		/// set cache lets small scrolls measure only a few rows, otherwise the search starts at row
		/// 0.
		/// </summary>
		private int FindIndexOnPosition(Graphics gx, int scrollPos, int count)
		{
			if (count == 0)
			{
				m_firstVisibleRow = ListRowInfo.Empty;
				return 0;
			}
			int pos = 0;
			int index = 0;
			int paddingH = m_listView.CellPadding.Vertical;
			
			// Growing the array also clears both cached rows, so the cached path below is skipped
			// after a count increase.
			if (m_rowInfo == null || count > m_rowInfo.Length)
				OnItemCountChanged();
						
			if (m_firstVisibleRow.Index >= 0)
			{
				if (scrollPos == m_firstVisibleRow.Position)
					return m_firstVisibleRow.Index;
				index = m_firstVisibleRow.Index;
				pos = m_firstVisibleRow.Position;
				// Walks backwards while the current row's bottom is at or after scrollPos and
				// stops at the first row whose bottom lies before scrollPos, or at row 0; that row
				// can sit wholly above scrollPos, and CalculateDraw covers this with a negative
				// offset.
				if (scrollPos < m_firstVisibleRow.Position)
				{
					while (pos + m_firstVisibleRow.Height >= scrollPos && index-1 >= 0)
					{
						--index;
						if (m_rowInfo[index] == 0)
							m_rowInfo[index] = (short)m_listView.MeasureTemplateHeight(gx, null, index);
						m_firstVisibleRow.Height = m_rowInfo[index] + paddingH;
						pos -= m_firstVisibleRow.Height;
					}
					m_firstVisibleRow.Index = index;
					m_firstVisibleRow.Position = pos;
					return index;
				}
			}

			// Forward search: with padded heights 24, 34 and scrollPos 30, row 0 ends at 24 and
			// does not pass 30, row 1 ends at 58 and does, so index 1 at position 24 is kept.
			while(true)
			{
				if (m_rowInfo[index] == 0)
					m_rowInfo[index] = (short)m_listView.MeasureTemplateHeight(gx, null, index);
				m_firstVisibleRow.Height = m_rowInfo[index] + paddingH;
				if (pos + m_firstVisibleRow.Height > scrollPos || index+1 >= count)
					break;
				pos += m_firstVisibleRow.Height;
				++index;
			}
			m_firstVisibleRow.Index = index;
			m_firstVisibleRow.Position = pos;

			return index;
		} // FindIndexOnPosition
		
		/// <summary>
		/// Advances from the given row until its bottom reaches endPos or the last row is hit; on
		/// return the ref values describe that row as index, top and padded height, in whatever
		/// coordinates startPos uses.
		/// </summary>
		private void CalculateToEnd(Graphics gx, ref int startIndex, ref int startPos, ref int height, int endPos, int count)
		{
			int paddingH = m_listView.CellPadding.Vertical;
			while (startPos + height < endPos && startIndex + 1 < count)
			{
				++startIndex;
				startPos += height;
				if (m_rowInfo[startIndex] == 0)
					m_rowInfo[startIndex] = (short)m_listView.MeasureTemplateHeight(gx, null, startIndex);
				height = m_rowInfo[startIndex] + paddingH;
			}
		} // CalculateToEnd
		
		/// <summary>
		/// Moves the scroll position into row coordinates by taking off viewOffset; with viewOffset
		/// 20, scrollPos 5 gives offset 15 and row position 0, so the rows start 15 pixels further
		/// down the view.
		/// </summary>
		public void CalculateDraw(Graphics gx, ref ListViewInfo rowInfo, ref ListViewDrawInfo draw, int scrollPos, int viewOffset, int count, int minViewPos, int maxViewPos)
		{
			int offset = 0;
			if (scrollPos < viewOffset)
			{
				offset += viewOffset - scrollPos;
				scrollPos = 0;
			}
			else
				scrollPos -= viewOffset;

			FindIndexOnPosition(gx, scrollPos, count);
			
			// When the first row starts above the scroll position its top is drawn above
			// minViewPos; with scrollPos 30 and a row at 24 the offset becomes -6.
			if (m_firstVisibleRow.Position < scrollPos)
				offset -= scrollPos - m_firstVisibleRow.Position;
			
			rowInfo.StartIndex = m_firstVisibleRow.Index;
			rowInfo.StartLogPos = m_firstVisibleRow.Position;
			rowInfo.StartViewPos = offset + minViewPos;
			draw.StartDrawIndex = rowInfo.StartIndex;
			draw.StartDrawPos = rowInfo.StartViewPos;
			int height = m_firstVisibleRow.Height;

			// The first pass finds the first row that reaches the clip start, which is where
			// drawing begins; the second goes on from there to maxViewPos to find EndIndex,
			// sharing height so the walk continues from the same row.
			CalculateToEnd(gx, ref draw.StartDrawIndex, ref draw.StartDrawPos, ref height, draw.StartClipPos, count);
			rowInfo.EndIndex = draw.StartDrawIndex;
			rowInfo.EndViewPos = draw.StartDrawPos;
			CalculateToEnd(gx, ref rowInfo.EndIndex, ref rowInfo.EndViewPos, ref height, maxViewPos, count);

			// With fewer than 10 rows left and no cached last row, every row from the first
			// visible one to the end is measured once, to give the list view an exact document
			// height.
			if (count - rowInfo.EndIndex < 10 && m_lastRow.Index < 0) // bottom so calculate precise
			{
				m_lastRow.Index  = rowInfo.StartIndex;
				m_lastRow.Position = rowInfo.StartLogPos;
				CalculateToEnd (ref m_lastRow, count);
				m_listView.CorrectDocumentHeight(m_lastRow.Position + m_lastRow.Height);
			}
			// EndViewPos is moved from the top to the bottom of the last row.
			rowInfo.EndViewPos += height;
		} // CalculateDraw
		
		/// <summary>
		/// Finds the row under document Y y; with StartLogPos 0 and padded heights 24, 34, y 10
		/// gives 0 and y 30 gives 1, while y 24 gives 0 because a shared edge goes to the upper
		/// row.
		/// </summary>
		public int GetRowAtPosition(int y, ref ListViewInfo rowInfo)
		{
			// Returns -1 above StartLogPos, and also when the walk runs past the last row.
			if (y < rowInfo.StartLogPos) return -1;

			Graphics gx = null;
			int paddingH = m_listView.CellPadding.Vertical;
			int startPos = rowInfo.StartLogPos;
			int iIndex = rowInfo.StartIndex;
			int count = m_listView.DataObjectCount;
			int result = iIndex;
			while (y > startPos)
			{
				int rowHeight = CalculateRowHeight(ref gx, iIndex, iIndex, paddingH);
				result = iIndex;
				if (y < startPos + rowHeight)
					break;
				++iIndex;
				if (iIndex >= count)
				{
					result = -1;
					break;
				}
				startPos += rowHeight;
			}
			if (gx != null)
				gx.Dispose();

			return result;
		} // GetRowAtPosition
	} // class DynamicRowsList

	#region UI Form classes
	/// <summary>
	/// Provides data for an action raised by a template element.
	/// </summary>
	public class UITemplateActionEventArgs
	{
		private ElementAction m_action;
		private EventArgs m_eventArgs;

		/// <summary>
		/// Create new UITemplateActionEventArgs from action and event arguments.
		/// </summary>
		/// <param name="action">UI element action</param>
		/// <param name="e">UI element event arguments</param>
		public UITemplateActionEventArgs(ElementAction action, EventArgs e)
		{
			m_action = action;
			m_eventArgs = e;
		}

		/// <summary>
		/// Get action.
		/// </summary>
		public ElementAction Action
		{
			get { return m_action; }
		}

		/// <summary>
		/// Get event arguments.
		/// </summary>
		public EventArgs EventArgs
		{
			get { return m_eventArgs; }
		}

	}
	/// <summary>
	/// FormButtonsType describe which button is pressed in form.
	/// </summary>
	public class FormButtonPressedEventArgs : System.EventArgs
	{
		FormButtonsType m_buttonID;

		/// <summary>
		/// Create new FormButtonPressedEventArgs from form buttons type.
		/// </summary>
		/// <param name="buttonID">type of buton form</param>
		public FormButtonPressedEventArgs(FormButtonsType buttonID)
		{
			m_buttonID = buttonID;
		}

		/// <summary>
		/// Get FormButtonsType which was pressed
		/// </summary>
		public FormButtonsType ButtonsType
		{
			get { return m_buttonID; }
		}
	}
	#endregion

}
namespace Renvaren.UIElements.Design.Behavior
{
	#region GrabHandleGlyph
	public class GrabHandleGlyph : SelectionGlyph
	{
		private bool m_primary;

		/// <summary>
		/// Places a HANDLESIZE square for the given position: left and top handles reach outside
		/// the control edge by HANDLESIZE minus HANDLEOVERLAP, right and bottom ones start
		/// HANDLEOVERLAP + 1 inside that edge, and edge-middle handles are centred; each also sets
		/// a cursor and resize rules.
		/// </summary>
		public GrabHandleGlyph(Rectangle controlBounds,
			GrabHandlePosition type, System.Windows.Forms.Design.Behavior.Behavior behavior, bool primarySelection) : base(behavior)
		{
			m_primary = primarySelection;

			m_hitTestCursor = Cursors.Default;
            m_rules = System.Windows.Forms.Design.SelectionRules.None;
            switch(type)
			{
				case GrabHandlePosition.TopLeft:
					m_bounds = new Rectangle(controlBounds.X + Utils.HANDLEOVERLAP - Utils.HANDLESIZE, controlBounds.Y + Utils.HANDLEOVERLAP - Utils.HANDLESIZE,Utils.HANDLESIZE, Utils.HANDLESIZE);
					m_hitTestCursor = Cursors.SizeNWSE;
					m_rules = System.Windows.Forms.Design.SelectionRules.LeftSizeable | System.Windows.Forms.Design.SelectionRules.TopSizeable;
					break;
				case GrabHandlePosition.TopRight:
					m_bounds = new Rectangle(controlBounds.Right- Utils.HANDLEOVERLAP - 1, controlBounds.Y + Utils.HANDLEOVERLAP - Utils.HANDLESIZE, Utils.HANDLESIZE, Utils.HANDLESIZE);
					m_hitTestCursor = Cursors.SizeNESW;
                    m_rules = System.Windows.Forms.Design.SelectionRules.TopSizeable | System.Windows.Forms.Design.SelectionRules.RightSizeable;
                    break;
				case GrabHandlePosition.BottomLeft:
					m_bounds = new Rectangle(controlBounds.X + Utils.HANDLEOVERLAP - Utils.HANDLESIZE, controlBounds.Bottom - Utils.HANDLEOVERLAP - 1, Utils.HANDLESIZE, Utils.HANDLESIZE);
					m_hitTestCursor = Cursors.SizeNESW;
					m_rules = System.Windows.Forms.Design.SelectionRules.BottomSizeable | System.Windows.Forms.Design.SelectionRules.LeftSizeable;
                    break;
				case GrabHandlePosition.BottomRight:
					m_bounds = new Rectangle(controlBounds.Right - Utils.HANDLEOVERLAP - 1, controlBounds.Bottom - Utils.HANDLEOVERLAP - 1, Utils.HANDLESIZE, Utils.HANDLESIZE);
					m_hitTestCursor = Cursors.SizeNWSE;
					m_rules = System.Windows.Forms.Design.SelectionRules.BottomSizeable | System.Windows.Forms.Design.SelectionRules.RightSizeable;
					break;
				case GrabHandlePosition.TopCenter:
					m_bounds = new Rectangle(controlBounds.X + (controlBounds.Width - Utils.HANDLESIZE)/2, controlBounds.Y + Utils.HANDLEOVERLAP - Utils.HANDLESIZE, Utils.HANDLESIZE, Utils.HANDLESIZE);
					m_hitTestCursor = Cursors.SizeNS;
					m_rules = System.Windows.Forms.Design.SelectionRules.TopSizeable;
					break;
				case GrabHandlePosition.BottomCenter:
					m_bounds = new Rectangle(controlBounds.X + (controlBounds.Width - Utils.HANDLESIZE)/2, controlBounds.Bottom - Utils.HANDLEOVERLAP - 1, Utils.HANDLESIZE, Utils.HANDLESIZE);
					m_hitTestCursor = Cursors.SizeNS;
					m_rules = System.Windows.Forms.Design.SelectionRules.BottomSizeable;
					break;
				case GrabHandlePosition.MiddleLeft:
					m_bounds = new Rectangle(controlBounds.X + Utils.HANDLEOVERLAP - Utils.HANDLESIZE, controlBounds.Y + (controlBounds.Height - Utils.HANDLESIZE)/2, Utils.HANDLESIZE, Utils.HANDLESIZE);
					m_hitTestCursor = Cursors.SizeWE;
					m_rules = System.Windows.Forms.Design.SelectionRules.LeftSizeable;
					break;
				case GrabHandlePosition.MiddleRight:
					m_bounds = new Rectangle(controlBounds.Right - Utils.HANDLEOVERLAP - 1, controlBounds.Y + (controlBounds.Height - Utils.HANDLESIZE)/2, Utils.HANDLESIZE, Utils.HANDLESIZE);
					m_hitTestCursor = Cursors.SizeWE;
					m_rules = System.Windows.Forms.Design.SelectionRules.RightSizeable;
					break;
			}

			// The hit-test area is the same square that Paint draws.
			m_hitBounds = m_bounds;
		}

		public override void Paint(PaintEventArgs pe)
		{
			Utils.DrawGrabHandle(pe.Graphics, m_bounds, m_primary);
		}

		
	}
	#endregion
	
}
namespace Renvaren.UIElements
{
	#region OptionPage
	/// <summary>
	/// Defines one informational page containing <see cref="OptionLabel"/> elements.
	/// </summary>
	/// <demo>OptionControl/MainForm.cs#Options</demo>
	[System.ComponentModel.Designer(typeof(Design.OptionPageDesigner))]
	public class OptionPage : OptionBasePage
	{
		/// <summary>Initializes a new instance of the <see cref="OptionPage"/> class.</summary>
		public OptionPage() : base(null)
		{
		}
		/// <summary>Initializes a new instance of the <see cref="OptionPage"/> class.</summary>
		internal OptionPage(OptionSectionCollection sections) : base(null)
		{
			m_sections = sections;
		}
		/// <summary>Initializes a new instance of the <see cref="OptionPage"/> class and initialized specified page title.</summary>
		/// <param name="title">The page title.</param>
		public OptionPage(string title) : base(title)
		{
		}
		/// <summary>Initializes a new instance of the <see cref="OptionPage"/> class with default labels and initialized specified page headers.</summary>
		/// <param name="type"><see cref="OptionLabelType"/> to use for default constructed labels</param>
		/// <param name="title">The page title</param>
		/// <param name="subtitle">The page subtitle</param>
		public OptionPage(OptionLabelType type, string title, string subtitle) : base(type, title, subtitle)
		{
		}

		OptionSectionCollection m_sections;

		/// <summary>Collection of <see cref="OptionSection"/> instances.</summary>
		[Category("Appearance"), DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		public OptionSectionCollection Sections
		{
			get
			{
				// Created on first access with the parent collection's owner, or null when the
				// page has no parent collection.
				if(m_sections == null)
					m_sections = new OptionSectionCollection(ParentCollection!=null ? ParentCollection.Owner : null);
				return m_sections;
			}
		}

		/// <summary>
		/// Releases the resources used by the <see cref="OptionPage"/>.
		/// </summary>
		/// <param name="disposing"><b>true</b> to release both managed and unmanaged resources; <b>false</b> to release only unmanaged resources</param>
		protected override void Dispose(bool disposing)
		{
			if(disposing && m_sections!=null)
			{
				// Each section is disposed, last to first, before the collection is cleared; the
				// reference is dropped even when disposing is false.
				for(int i=m_sections.Count-1; i>=0; i--)
					m_sections[i].Dispose();

				m_sections.Clear();
			}

			m_sections = null;
			base.Dispose(disposing);
		}
		/// <summary>Raises the <see cref="ParentCollectionChanged"/> event.</summary>
		/// <param name="e"><see cref="EventArgs"/> that contains the event data.</param>
		protected override void OnParentCollectionChanged(EventArgs e)
		{
			// Reading Sections creates the collection if it is missing, so the new owner is
			// applied even before sections are added.
			Sections.SetOwner(ParentCollection != null ? ParentCollection.Owner : null);
			base.OnParentCollectionChanged(e);
		}
	}
	#endregion
}
