/*
 * Lays out and paints one option row: an optional icon, a title text and a secondary label,
 * arranged in one of several layouts, plus an optional control on the right. The same drawing
 * routines serve two passes, chosen by bMeasureH. MeasureAutoHeight runs them to compute a row
 * height, and OnPaint runs them to draw. Measured heights and widths are cached on the OptionLabel
 * item, where zero means not yet measured, so each item is measured once. DrawRow lets a single
 * instance paint many items: it points m_row at each item, positions itself and swaps in a
 * temporary back color for odd rows. It then sizes the item's right control from the rectangles
 * that the paint pass left in m_TitleRect and m_clientRect.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Imaging;
using System.ComponentModel;
using Renvaren.Drawing;
using Tk = Renvaren.UIElements.Constants;
using Renvaren.UIElements.Internals;
using Renvaren.UIElements.Themes;

namespace Renvaren.UIElements
{
	/// <summary>
	/// A control which represents UIOptionList Element.
	/// </summary>	
  [ToolboxItem(false)]
	[DesignTimeVisible(false)]
	public class UIOptionRow : UIControl
	{
		/// <summary>
		/// The item being shown or measured. DrawRow and MeasureAutoHeight replace it for each
		/// item, so it is not fixed to one data item.
		/// </summary>
		private OptionLabel m_row = OptionLabel.Empty;
		/// <summary>
		/// Ownership flag for m_labelText: true means the UIText belongs to the style and must not
		/// be disposed or changed here; false means this row created or cloned it and owns it.
		/// </summary>
		private bool bLabelFromStyle = true;
    private Color m_oddRowColor = Color.Transparent;
    private SolidBrush m_labelForeBrush;

		/// <summary>
		/// These static values are scaled for DPI once and shared by every UIOptionRow, so setting
		/// LabelXOffset on one row changes the offset for all rows.
		/// </summary>
		static private int m_labelXOffset = Tk.DPIScaleX(6); // default label X offset
		static private int m_LabelMargin = Tk.DPIScaleX(3);
		static private int m_hOffset = Tk.DPIScaleX(2);

		private UIText m_labelText;

    private SolidBrush m_oddRowBrush;
    /// <summary>
    /// A width or height of zero or less means "use the image size". With a positive width,
    /// GetImageRects reserves exactly that width for the icon column.
    /// </summary>
    internal Size m_iconAreaSize = new Size(-1, -1);
    private OptionLabelType m_optionLabelType = OptionLabelType.OnlyText;
		private SolidBrush m_topBorder;
		private SolidBrush m_bottomBorder;
    private InternalOptionItemFlags m_flags;

		private bool m_bShowText;
		private Brush m_textBrush;
		private Brush m_labelBrush;
		private Brush m_shadowBrush;
		private Brush m_shadowLabelBrush;
		private Font m_textFont;
		private Font m_labelFont;
		private Rectangle m_TitleRect = Rectangle.Empty;
		private Rectangle m_clientRect = Rectangle.Empty;

		internal static Color DefaultDescriptionColor = Color.FromArgb(120, 120, 120);
		/// <summary>
		/// Creates a new instance of UIOptionRow
		/// </summary>	
		public UIOptionRow()
		{
			// Icons are shown by default. DrawRow and MeasureAutoHeight overwrite this flag on
			// every call from their bShowIcon argument.
			m_flags |= InternalOptionItemFlags.ShowIcon;
			this.SetFlags(ElementInternalFlags.ClipContent, true);
		}


		/// <summary>
		/// Releases the unmanaged resources used by the UIOptionRow and optionally releases the managed resources.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			// A style-supplied UIText is shared, so it is disposed only when this row owns it.
			if (m_labelText != null && !bLabelFromStyle)
			{
				m_labelText.Dispose(); m_labelText = null;
			}
			if (m_labelForeBrush != null)
			{
				m_labelForeBrush.Dispose(); m_labelForeBrush = null;
			}

      if (this.m_oddRowBrush != null)
      {
        this.m_oddRowBrush.Dispose();
        this.m_oddRowBrush = null;
      }
			if (m_topBorder != null)
			{
				m_topBorder.Dispose(); m_topBorder = null;
			}
			if (m_bottomBorder != null)
			{
				m_bottomBorder.Dispose(); m_bottomBorder = null;
			}
			base.Dispose(disposing);
		}


		#region DefaultSize
		/// <summary> The default size of the option row. The actual height is set in OptionListPage.</summary>
		///<exclude/>
		protected internal override Size DefaultSize
		{
			get
			{
				return new Size(220, 40);
			}
		}
		#endregion

		#region DataContext

		/// <see cref="Renvaren.UIElements.UIControl.DataContext"/>
    public override object DataContext
		{
			get { return m_row; }
			set
			{
				// A null value leaves the current item in m_row but is still passed to the base
				// DataContext; any other non-OptionLabel value throws.
				if ((null != value) && !(value is OptionLabel))
				{
					throw new ArgumentException("Data source must be OptionLabel type");
				}
				if (value != null)
				{
					m_row = (OptionLabel)value;
				}
				base.DataContext = value;
			}
		}

		/// <summary>
		/// Represents the current data context when the control is databound. Initial value is OptionLabel.Empty
		/// </summary>	
		public OptionLabel OptionLabel
		{
			get { return m_row; }
			set
			{
				// Unlike Text and SubTitle, which write through to the item without repainting,
				// replacing the whole item invalidates the control.
				m_row = value; Invalidate();
			}
		}
		#endregion


		#region LabelText
		/// <summary>
		/// Represents the text properties of the right part of list item
		/// </summary>
    protected UIText LabelText
		{
			get
			{
				// Creates a private UIText on first access, so callers of LabelText never see
				// null.
				if (m_labelText == null)
					PrivateLabelText();
				return m_labelText;
			}
		}

    /// <summary>
    /// Adopts a style-owned UIText. Any private copy is disposed first, and the flag marks the new
    /// value as not owned, so Dispose will leave it alone.
    /// </summary>
    internal void SetStyleLabelText(UIText value)
    {
      if (m_labelText != null && !bLabelFromStyle)
      {
        m_labelText.Dispose();
        m_labelText = null;
      }
      bLabelFromStyle = true;
      m_labelText = value;
    }

		/// <summary>
		/// Copy-on-write accessor for setters. If the UIText still belongs to the style, it is
		/// cloned so that changes to font or color affect only this row.
		/// </summary>
		private UIText PrivateLabelText()
		{
			if (m_labelText == null)
			{
				m_labelText = new UIText();
				bLabelFromStyle = false;
			}
			else if (bLabelFromStyle)
			{
				m_labelText = m_labelText.Clone();
				bLabelFromStyle = false;
			}
			return m_labelText;
		}

		/// <summary>Represents the font used to display the text of list item, default value is Control.DefaultFont</summary>
		public Font LabelFont
		{
			get { return LabelText.Font; }
			set 
			{
				// The label font changes row measurement, so the parent view's cached m_rowWidth
				// is cleared to zero before layout is redone.
				PrivateLabelText().Font = value;
				if (this.Parent != null && this.Parent is UIOptionView)
				{
					((UIOptionView)Parent).m_rowWidth = 0; UpdateLayout();
				}
			}
		}
		

		///<exclude/>
		protected internal virtual bool ShouldSerializeLabelFont() { return LabelText.Font != null; }

		/// <summary> Resets label font.</summary>
		public virtual void ResetLabelFont() { PrivateLabelText().ResetFont(); }
		#endregion

		#region LabelForeColor

		/// <summary>Represents the foreground color of row title.</summary>
		public Color LabelForeColor
		{
      get { return LabelText.ForeColor; }
      set { this.PrivateLabelText().ForeColor = value; }
		}

		///<exclude/>
		protected internal virtual bool ShouldSerializeLabelForeColor()
		{
			// Serialized only when the color differs from DefaultDescriptionColor, the gray
			// (120,120,120) that ResetLabelForeColor restores.
			return LabelText.ForeColor != DefaultDescriptionColor;
		}

		/// <summary> Resets description fore color.</summary>
		public virtual void ResetLabelForeColor()
		{
			PrivateLabelText().ForeColor = DefaultDescriptionColor;
		}
		#endregion

		#region Misc
		public override string Text
		{
			get { return m_row.Text; }
			set { m_row.Text = value; }
		}

		/// <summary>
		/// Represents the displayed text in the right part of row.
		/// </summary>
		public string SubTitle
		{
			get { return m_row.Label; }
			set { m_row.Label = value;  }
		}

		/// <summary>
		/// Gets or sets the background color of option row only rows with odd index
		/// </summary>
		public Color OddRowColor
		{
			get { return m_oddRowColor; }
			set
			{
				if (m_oddRowColor != value)
				{
					// The draw objects are reset and the cached brush is disposed so that DrawRow
					// builds a new brush with the new color the next time an odd row is painted.
					ResetActualDrawObjects(DrawObjects.Flags.BkgndChanged);
					m_oddRowColor = value;
					if (m_oddRowBrush != null)
					{
						m_oddRowBrush.Dispose(); m_oddRowBrush = null;
					}
					Invalidate();
				}
			}
		}
		

		/// <summary>
		/// set/get x offset from left of rectangle to left of label row. It is useful when TextUnderLabel or LabelUnderText style is used
		/// </summary>
		public int LabelXOffset
		{
			get { return m_labelXOffset; }
			set
			{
				m_labelXOffset = value;
			}
		}
		#endregion
		/// <summary>
		/// This method changes all fonts in the element tree (element composition).
		/// </summary>
		///<exclude/>
		///<param name="fontOwner">Font owner. May be null.</param>
		///<param name="font">New font</param>
		protected internal override void OnFontChanged(UIElement fontOwner, Font font)
		{
			base.OnFontChanged(fontOwner, font);

			//List item height may depend on font
			if (this.Parent != null && this.Parent is UIOptionView)
			{
				((UIOptionView)Parent).m_rowWidth = 0; Parent.UpdateLayout();
			}
		}


		/// <summary>
		/// Narrows textRect to leave room on the right. A visible non-focusable right control takes
		/// its measured width plus m_hOffset. With no visible right control, an OptionBasePage
		/// arrow bitmap takes its width plus a scaled 10. Returns false only for a visible
		/// focusable right control; callers store the result in m_bShowText, and when it is false
		/// the title text is not drawn.
		/// </summary>
		private bool CorrectTextRect(ref Rectangle textRect)
		{
      UIElement rightControl = m_row.RightControl;
			if (rightControl != null && rightControl.ElementIsVisible)
			{
				if (!rightControl.IsFocusable)
				{
					Rectangle cbRect = rightControl.Layout.GetBounds(textRect);
					textRect.Width -= cbRect.Width + m_hOffset;
				}
				else
				{
					return false;
				}
			}
			else if ((m_row is OptionBasePage) && ((OptionBasePage)m_row).ArrowBitmap != null)
			{
				textRect.Width -= ((OptionBasePage)m_row).ArrowBitmap.Width + Tk.DPIScaleX(10); // 10 is the offset from the right edge
			}
			return true;
		}



		internal int MeasureAutoHeight(Graphics gx, OptionLabel item, Size availableSize, OptionLabelType type, bool bShowIcon)
		{
			if (bShowIcon)
				m_flags |= InternalOptionItemFlags.ShowIcon;
			else
				m_flags &= ~InternalOptionItemFlags.ShowIcon;

			string text, labelText;
			int heightSaved = 0, margin, height = 0;
			Rectangle imgDrawRect;
			Rectangle imgBmpRect;
      Thickness thickness;

      thickness = this.Padding;
			margin = thickness.Vertical + 2 * BorderOffset;

			// The usable width excludes horizontal padding and borders, and then the icon column,
			// so wrapped text is measured against the width it will really get.
			availableSize.Width -= this.Padding.Horizontal + 2 * BorderOffset;

			m_row = item;
			text = m_row.DisplayText;
			labelText = m_row.Label;
			if ((m_flags & InternalOptionItemFlags.ShowIcon) != 0)
			{
				imgDrawRect = new Rectangle(0, 0, availableSize.Width, availableSize.Height);
				imgBmpRect = Rectangle.Empty;
				availableSize.Width -= GetImageRects(m_row.Icon, ref imgDrawRect, ref imgBmpRect);
				heightSaved = imgBmpRect.Height;
			}

			if (string.IsNullOrEmpty(labelText))
			{
				labelText = null;
			}
			
			//set correct fonts form style inheritance
			if (string.IsNullOrEmpty(text))
			{
				text = null;
			}
      m_textFont = this.Font;
			// The label falls back to the row font when its own UIText has no font set.
			m_labelFont = LabelText.m_font != null ? LabelText.m_font : m_textFont;

			Rectangle rect = new Rectangle(0, 0, availableSize.Width, availableSize.Height);
      m_bShowText = this.CorrectTextRect(ref rect);

			if (type == OptionLabelType.LabelAndText)
			{
        height = this.DrawLabelAndText(gx, (string)text, (string)labelText, ref rect, true);
			}
			else if (type == OptionLabelType.LeftTextAndRightLabel)
			{
        height = this.DrawLeftTextAndRightLabel(gx, (string)text, (string)labelText, ref rect, true);
			}
			else if (type == OptionLabelType.LeftLabelAndRightText)
			{
        height = this.DrawLeftLabelAndRightText(gx, (string)text, (string)labelText, ref rect, true);
			}
			else if (type == OptionLabelType.TextUnderLabel)
			{
        height = this.DrawTextUnderLabel(gx, (string)text, (string)labelText, ref rect, true);
			}
			else if (type == OptionLabelType.LabelUnderText)
			{
        height = this.DrawLabelUnderText(gx, (string)text, (string)labelText, ref rect, true);
			}
			else
			{
        height = this.DrawDefaultText(gx, (string)text, (string)labelText, ref rect, true);
			}
			// Takes the larger of the text height and the icon bitmap height, so a tall icon is
			// never clipped by a short text row.
			if (height < heightSaved)
				height = heightSaved;
			height += margin;

			return height;
		}


		/// <summary>
		/// Centers the icon in its column. Returns the width to reserve, and fills drawRect with
		/// the target rectangle and imgRect with the source crop. Example: an area of 32x20 with a
		/// 24x24 image crops 2 pixels from the top and bottom (iy=2, ih=20), shifts x right by 4,
		/// and returns 32. With no area size, a 24x24 image gets h=w=24, no crop, and a return
		/// value of 24 plus a scaled 2.
		/// </summary>
		private int GetImageRects(Image img, ref Rectangle drawRect, ref Rectangle imgRect)
		{
			if ((m_flags & InternalOptionItemFlags.ShowIcon) != 0)
			{
				int w = m_iconAreaSize.Width <= 0 ? (img != null ? img.Width : 0) : m_iconAreaSize.Width;
				int iw = 0;
				// When there is no icon area size and no image, no column is reserved at all.
				if (w <= 0)
				{
					return 0;
				}
				if (img != null && img.Height > 0)
				{
					int h = m_iconAreaSize.Height <= 0 ? w : m_iconAreaSize.Height;
					int x = drawRect.Left;
					int y = drawRect.Top;
					int ih = img.Height;
					int ix = 0;
					int iy = 0;
					iw = img.Width;

					// An image taller than the area is cropped evenly from top and bottom; a
					// shorter one is moved down to center it. Widths are handled the same way
					// below.
					if (h < ih)
					{
						iy = (ih - h) / 2;
						ih = h;
					}
					else if (ih < h)
					{
						y += (h - ih) / 2;
					}

					if (w < iw)
					{
						ix = (iw - w) / 2;
						iw = w;
					}
					else if (iw < w)
					{
						x += (w - iw) / 2;
					}

					drawRect = new Rectangle(x, y, iw, ih);
					imgRect = new Rectangle(ix, iy, iw, ih);
				}
				if (m_iconAreaSize.Width > 0)
				{
					return m_iconAreaSize.Width;
				}
				return w + Tk.DPIScaleX(2);
			}
			return 0;
		}

		/// <summary>
		/// Label in a right-aligned left column, text to its right. The column width comes from the
		/// section's LabelCellWidth when set, so labels line up across rows; otherwise it comes
		/// from this label's measured width plus m_LabelMargin. Example with a margin of 3 and a
		/// label 50 wide: lw=53, the label rect is 50 wide, and the text starts 56 pixels from the
		/// left edge.
		/// </summary>
		private int DrawLabelAndText(Graphics gx, string text, string labelText, ref Rectangle textRect, bool bMeasureH)
		{
			OptionItemCollection coll = m_row.ParentCollection;
			Rectangle rect = textRect;
			Rectangle rect2 = textRect;
			int lw = 0;
			if (coll != null && coll.m_section != null)
			{
				lw = coll.m_section.LabelCellWidth;
			}
			if (lw == 0 && labelText != null)
			{
				Size sz = gx.MeasureString(labelText, m_labelFont, false);
				lw = sz.Width + m_LabelMargin;
			}
			rect.Width = lw - m_LabelMargin;
			int x2 = rect.Right + 2 * m_LabelMargin;
			// On return, textRect holds the text area, shrunk vertically by m_hOffset on each
			// side.
			textRect = new Rectangle(x2, rect2.Y + m_hOffset, rect2.Right - x2, rect2.Height - 2 * m_hOffset);
			if (!bMeasureH)
			{
				//Draw left
				if (labelText != null)
				{
					gx.DrawAlignedString(labelText, m_labelFont, m_labelBrush, m_shadowLabelBrush, rect, Alignment.Right, m_row.WrapLabel ? DrawStringOptions.None : DrawStringOptions.NoWrap);
				}
				if (text != null && this.m_bShowText)
				{
				gx.DrawAlignedString(text, m_textFont, m_textBrush, m_shadowBrush, textRect, Alignment.Left, m_row.WrapText ? DrawStringOptions.None : DrawStringOptions.NoWrap);
				}
			}
			else
			{
				// Heights are measured only while their cached value is zero. A non-wrapping line
				// is measured with the sample string "Q", so it gets one line height whatever the
				// content.
				if (labelText != null && m_row.m_labelHeight == 0)
				{
					if (m_row.WrapLabel)
					{
						m_row.m_labelHeight = (short)gx.MeasureString(labelText, m_labelFont, textRect.Width).Height;
					}
					else
					{
						m_row.m_labelHeight = m_labelText.m_font != null ? (short)LabelText.FontHeight(this.ElementContainer) : (short)gx.MeasureString("Q", m_labelFont, false).Height;
					}
				}
				if (text != null && m_row.m_textHeight == 0)
				{
					if (m_row.WrapText)
					{
						m_row.m_textHeight = (short)gx.MeasureString(text, m_textFont, textRect.Width).Height;
					}
					else
					{
						m_row.m_textHeight = (short)gx.MeasureString("Q", m_textFont, false).Height;
					}
				}

				// The row is as tall as the taller of label and text, plus m_hOffset above and
				// below.
				return 2 * m_hOffset + (m_row.m_labelHeight < m_row.m_textHeight ? m_row.m_textHeight : m_row.m_labelHeight);
			}
			return 0;
		}

		/// <summary>
		/// Label at the top left, text in the remaining space below it, indented by m_labelXOffset.
		/// The indent applies even when there is no label. The measured height is label height plus
		/// text height, with no extra offsets.
		/// </summary>
		private int DrawTextUnderLabel(Graphics gx, string text, string labelText, ref Rectangle textRect, bool bMeasureH)
		{
			Rectangle rect = textRect;
			int labelH = 0;

			if (labelText != null)
			{
				if (m_row.m_labelHeight == 0)
				{
					if (m_row.WrapLabel)
					{
						m_row.m_labelHeight = (short)gx.MeasureString(labelText, m_labelFont, textRect.Width).Height;
					}
					else
					{
						m_row.m_labelHeight = m_labelText.m_font != null ? (short)LabelText.FontHeight(this.ElementContainer) : (short)gx.MeasureString("Q", m_labelFont, false).Height;
					}
				}
				labelH = m_row.m_labelHeight;
				rect.Height = labelH;
				textRect.Y += labelH;
				textRect.Height -= labelH;
			}
			textRect.X += m_labelXOffset;
			textRect.Width -= m_labelXOffset;

			if (!bMeasureH)
			{
				if (labelText != null)
				{
					gx.DrawAlignedString(labelText, m_labelFont, m_labelBrush, m_shadowLabelBrush, rect, Alignment.TopLeft, m_row.WrapLabel ? DrawStringOptions.None : DrawStringOptions.NoWrap);
				}

				if (text != null && this.m_bShowText)
				{
					gx.DrawAlignedString(text, m_textFont, m_textBrush, m_shadowBrush, textRect, Alignment.CenterLeft, m_row.WrapText ? DrawStringOptions.None : DrawStringOptions.NoWrap);
				}
			}
			else
			{
				if (text != null)
				{
					if (m_row.m_textHeight == 0)
					{
						if (m_row.WrapText)
						{
							m_row.m_textHeight = (short)gx.MeasureString(text, m_textFont, textRect.Width).Height;
						}
						else
						{
							m_row.m_textHeight = (short)gx.MeasureString("Q", m_textFont, false).Height;
						}
					}
					labelH += m_row.m_textHeight;
				}
				return labelH;
			}
			return 0;
		}

		/// <summary>
		/// Text on top, label below. With AutoHeight the text band is one measured text height plus
		/// m_hOffset; otherwise it takes three fifths of the rectangle, for example 24 of 40
		/// pixels. The label band starts m_hOffset above the text band's bottom, so the two overlap
		/// by that amount.
		/// </summary>
		private int DrawLabelUnderText(Graphics gx, string text, string labelText, ref Rectangle textRect, bool bMeasureH)
		{
			Rectangle rect = textRect;
			int labelH = 0;

			if (text != null)
			{
				if (m_row.AutoHeight)
				{
					if (m_row.m_textHeight == 0)
					{
						if (m_row.WrapText)
						{
							m_row.m_textHeight = (short)gx.MeasureString(text, m_textFont, textRect.Width).Height;
						}
						else
						{
							m_row.m_textHeight = (short)gx.MeasureString("Q", m_textFont, false).Height;
						}
					}
					labelH = m_row.m_textHeight + m_hOffset;
				}
				else
				{
					labelH = textRect.Height * 3 / 5;
				}
			}
			// When there is no text, labelH stays 0, the text band collapses to zero height and
			// the label gets the whole rectangle.
			int height = textRect.Height - labelH;
			textRect.Height = labelH;
			rect.Height = height + m_hOffset;
			rect.Y = textRect.Bottom - m_hOffset;

			rect.X += m_labelXOffset;
			rect.Width -= m_labelXOffset;

			if (!bMeasureH)
			{
				if (text != null && this.m_bShowText)
				{
					gx.DrawAlignedString(text, m_textFont, m_textBrush, m_shadowBrush, textRect, Alignment.CenterLeft, m_row.WrapText ? DrawStringOptions.None : DrawStringOptions.NoWrap);
				}

				if (labelText != null)
				{
					gx.DrawAlignedString(labelText, m_labelFont, m_labelBrush, m_shadowLabelBrush, rect, Alignment.TopLeft, m_row.WrapLabel ? DrawStringOptions.None : DrawStringOptions.NoWrap);
				}
			}
			else
			{
				int labelHeight = labelH;
				if (labelText != null && m_row.m_labelHeight == 0)
				{
					if (m_row.WrapLabel)
					{
						m_row.m_labelHeight = (short)gx.MeasureString(labelText, m_labelFont, rect.Width).Height;
					}
					else
					{
						m_row.m_labelHeight = (short)gx.MeasureString("Q", m_labelFont, false).Height;
					}
				}
				// The measured height is the text band (including its m_hOffset) plus the label
				// height.
				return labelHeight + m_row.m_labelHeight;
			}
			return 0;
		}

		/// <summary>
		/// Text only; the label is ignored here. The text is drawn with the control's TextAlignment
		/// inside the rectangle shrunk by m_hOffset at top and bottom.
		/// </summary>
		private int DrawDefaultText(Graphics gx, string text, string labelText, ref Rectangle textRect, bool bMeasureH)
		{
			if (!bMeasureH)
			{
				textRect = new Rectangle(textRect.Left, textRect.Top + m_hOffset, textRect.Width, textRect.Height - 2 * m_hOffset);
				if (text != null && this.m_bShowText)
				{
          gx.DrawAlignedString(text, m_textFont, m_textBrush, m_shadowBrush, textRect, this.TextAlignment, m_row.WrapText ? DrawStringOptions.None : DrawStringOptions.NoWrap);
				}
			}
			else
			{
				if (m_row.m_textHeight == 0)
				{
					// Without text or without wrapping, one "Q" line is still measured, so an
					// empty row keeps a one-line height.
					if (m_row.WrapText && text != null)
					{
						m_row.m_textHeight = (short)gx.MeasureString(text, m_textFont, textRect.Width).Height;
					}
					else
					{
						m_row.m_textHeight = (short)gx.MeasureString("Q", m_textFont, false).Height;
					}
				}
				return m_row.m_textHeight + 2 * m_hOffset;
			}
			return 0;
		}

		/// <summary>
		/// Label right-aligned across the full width, text left-aligned in the width that remains
		/// after the label's cached width and m_LabelMargin are removed. Label width and height are
		/// cached together; a missing label caches zero, so the measurement is repeated on later
		/// calls.
		/// </summary>
		private int DrawLeftTextAndRightLabel(Graphics gx, string text, string labelText, ref Rectangle textRect, bool bMeasureH)
		{
			if (m_row.m_labelWidth == 0)
			{
				Size sz = Size.Empty;
				if (labelText != null)
				{
					if (m_row.WrapLabel)
					{
						sz = Size.Ceiling(gx.MeasureString(labelText, m_labelFont, textRect.Width));
					}
					else
					{
						sz = gx.MeasureString(labelText, m_labelFont, false);
					}
				}
				m_row.m_labelWidth = (short)sz.Width;
				m_row.m_labelHeight = (short)sz.Height;
			}
			if (labelText != null && !bMeasureH)
			{
				gx.DrawAlignedString(labelText, m_labelFont, m_labelBrush, m_shadowLabelBrush, textRect, Alignment.Right, m_row.WrapLabel ? DrawStringOptions.None : DrawStringOptions.NoWrap);
			}

			if (text != null)
			{
				textRect.Width -= m_row.m_labelWidth + m_LabelMargin;
				if (!bMeasureH)
				{
					if (this.m_bShowText)
					{
						gx.DrawAlignedString(text, m_textFont, m_textBrush, m_shadowBrush, textRect, Alignment.Left, m_row.WrapText ? DrawStringOptions.None : DrawStringOptions.NoWrap);
					}
				}
				else if (m_row.m_textHeight == 0)
				{
					if (m_row.WrapText)
					{
						m_row.m_textHeight = (short)gx.MeasureString(text, m_textFont, textRect.Width).Height;
					}
					else
					{
						m_row.m_textHeight = (short)gx.MeasureString("Q", m_textFont, false).Height;
					}
				}
			}
			// This inflate changes the caller's rectangle, which in OnPaint is m_TitleRect;
			// DrawRow later uses it to size an OptionTextBox control.
			textRect.Inflate(-m_hOffset, -m_hOffset);
			// Returns the larger cached height, without the m_hOffset margins that other layouts
			// add.
			return m_row.m_textHeight > m_row.m_labelHeight ? m_row.m_textHeight : m_row.m_labelHeight;
		}

		/// <summary>
		/// Label on the left at its cached width, text right-aligned in the rest. The label takes
		/// the full available width when it does not wrap, because it is measured against
		/// Int32.MaxValue.
		/// </summary>
		private int DrawLeftLabelAndRightText(Graphics gx, string text, string labelText, ref Rectangle textRect, bool bMeasureH)
		{
			if (m_row.m_labelWidth == 0)
			{
				Size sz = Size.Empty;
				if (labelText != null)
				{
					sz = Size.Ceiling(gx.MeasureString(labelText, m_textFont, m_row.WrapLabel ? textRect.Width : Int32.MaxValue));
				}
				m_row.m_labelWidth = (short)sz.Width;
				m_row.m_labelHeight = (short)sz.Height;
			}
			if (labelText != null)
			{
				Rectangle labelRect = textRect;
				int lw = m_row.m_labelWidth + m_LabelMargin;
				labelRect.Width = m_row.m_labelWidth;
				// The text area starts after the label width plus m_LabelMargin, and only when a
				// label exists.
				textRect.X += lw;
				textRect.Width -= lw;
				if (!bMeasureH)
				{
					gx.DrawAlignedString(labelText, m_textFont, m_textBrush, m_shadowBrush, labelRect, Alignment.Left, m_row.WrapLabel ? DrawStringOptions.None : DrawStringOptions.NoWrap);
				}
			}
			if (text != null)
			{
				if (!bMeasureH)
				{
					gx.DrawAlignedString(text, m_labelFont, m_labelBrush, m_shadowLabelBrush, textRect, Alignment.Right, m_row.WrapText ? DrawStringOptions.None : DrawStringOptions.NoWrap);
				}
				else if (m_row.m_textHeight == 0)
				{
					if (m_row.WrapText)
					{
						m_row.m_textHeight = (short)gx.MeasureString(text, m_labelFont, textRect.Width).Height;
					}
					else
					{
						m_row.m_textHeight = (short)gx.MeasureString("Q", m_labelFont, false).Height;
					}
				}
			}
			textRect.Inflate(-m_hOffset, -m_hOffset);
			return m_row.m_textHeight > m_row.m_labelHeight ? m_row.m_textHeight : m_row.m_labelHeight;
		}
		/// <summary>
		/// Paints the surface of the element. Derived control may override this method to custom paint content ( you MUST call base.OnPaint() to draw background and border of element).
		/// </summary>		
		/// <param name="e">Paint parameters</param>	
    /// <param name="rect">Rectangle to paint</param>	
    protected override void OnPaint(UIPaintEventArgs e, Rectangle rect)
    {
      DrawObjects objects = this.ActualDrawObjects;
      string text = m_row.DisplayText;
			string labelText = m_row.Label;
			// The icon is drawn first, and the content rectangle is then moved right by the
			// reserved column width. The image is drawn only when a crop rectangle was produced,
			// but the column is reserved whenever GetImageRects returns more than zero.
			if ((m_flags & InternalOptionItemFlags.ShowIcon) != 0)
			{
				Rectangle drawRect = rect;
				Rectangle imgRect = Rectangle.Empty;
				Image img = m_row.Icon;
				int dx;
				if ((dx = GetImageRects(img, ref drawRect, ref imgRect)) > 0)
				{
					if (imgRect.Width > 0)
					{
						e.Graphics.DrawImageEx(img, drawRect, imgRect.Left, imgRect.Top, imgRect.Width, imgRect.Height, null);
					}
					rect.X += dx;
					rect.Width -= dx;
				}
			}
			
			
			if (string.IsNullOrEmpty(text))
			{
				text = null;
			}
			// m_clientRect keeps the area after the icon, and m_TitleRect is narrowed further by
			// CorrectTextRect and the layout routine. DrawRow reads both after DrawElement to
			// place the right control.
			m_clientRect = rect;
			m_TitleRect = rect;
			//Set correct brushes and fonts for element
      m_textFont = objects.Font;
      m_textBrush = objects.ForeBrush;
      m_shadowBrush = objects.ShadowForeBrush;
			

			//Set correct brushes and fonts for label
			if (string.IsNullOrEmpty(labelText))
			{
				labelText = null;
			}
			// Calling LabelText here makes sure m_labelText exists before the next line reads it
			// directly.
			m_labelFont = LabelText.m_font != null ? LabelText.m_font : m_textFont;

			// A label color with zero alpha means "not set", and the label then reuses the row's
			// text brush. Otherwise one cached SolidBrush is kept and recolored instead of
			// allocating a new one per paint.
			if (m_labelText.ForeColor.A == 0)
			{
				m_labelBrush = m_textBrush;
			}
			else
			{
				if (m_labelForeBrush == null)
				{
					m_labelForeBrush = new SolidBrush(m_labelText.ForeColor);
				}
				else
				{
					m_labelForeBrush.Color = m_labelText.ForeColor;
				}
				m_labelBrush = m_labelForeBrush;
			}
			// First Thing: CorrectTextRect or label measuring
			m_bShowText = CorrectTextRect(ref m_TitleRect);

			//Draw String
			if (m_optionLabelType == OptionLabelType.LabelAndText)
			{
				this.DrawLabelAndText(e.Graphics, (string)text, (string)labelText, ref m_TitleRect, false);
			}
			else if (m_optionLabelType == OptionLabelType.LeftTextAndRightLabel)
			{
				this.DrawLeftTextAndRightLabel(e.Graphics, (string)text, (string)labelText, ref m_TitleRect, false);
			}
			else if (m_optionLabelType == OptionLabelType.LeftLabelAndRightText)
			{
				this.DrawLeftLabelAndRightText(e.Graphics, (string)text, (string)labelText, ref m_TitleRect, false);
			}
			else if (m_optionLabelType == OptionLabelType.TextUnderLabel)
			{
				this.DrawTextUnderLabel(e.Graphics, (string)text, (string)labelText, ref m_TitleRect, false);
			}
			else if (m_optionLabelType == OptionLabelType.LabelUnderText)
			{
				this.DrawLabelUnderText(e.Graphics, (string)text, (string)labelText, ref m_TitleRect, false);
			}
			else
			{
				this.DrawDefaultText(e.Graphics, (string)text, (string)labelText, ref m_TitleRect, false);
			}
		}

		/// <summary>
		/// Paints one item using this shared instance. The order matters: set the item and flags,
		/// clear the layout, apply any odd-row color, position and draw, size and draw the right
		/// control, restore the color, then draw the border lines. The item's own OptionLabelType
		/// wins, and the type argument applies only when the item's type is Default.
		/// </summary>
		internal void DrawRow(UIPaintEventArgs e, OptionLabel item, OptionLabelType type, Point pos, Size itemSize, bool bShowIcon, bool bOddRow)
		{
			//We have to reset	m_layout, because Parent changes frequently -> m_Layout is ignore
			if (bShowIcon)
				m_flags |= InternalOptionItemFlags.ShowIcon;
			else
				m_flags &= ~InternalOptionItemFlags.ShowIcon;
			m_row = item;
			m_layout = ElementLayout.Empty;
			Color prevColor = Color.Empty; SolidBrush prevBrush = null; bool bChanged = false;

			m_optionLabelType = item.OptionLabelType;
			if (m_optionLabelType == OptionLabelType.Default)
				m_optionLabelType = type;
			// The odd-row color is applied only for odd rows, only when it is not Transparent and
			// only when it differs from the current back color. The previous color and brush are
			// saved so they can be restored after drawing.
			if (bOddRow && m_oddRowColor != Color.Transparent && m_oddRowColor != ActualDrawObjects.BackColor)
			{
				bChanged = true;
				if (m_oddRowBrush == null)
				{
					m_oddRowBrush = new SolidBrush(m_oddRowColor);
				}
				prevColor = ActualDrawObjects.BackColor;
				prevBrush = ActualDrawObjects.BackBrush;
				ActualDrawObjects.SetTempBackColor(m_oddRowColor, m_oddRowBrush);
			}
			// Rows are stacked vertically by the item's m_position offset from pos.
			SetPosition(new Point(pos.X, pos.Y + item.m_position), itemSize);
			DrawElement(e, this.Bounds.Location);

			UIElement rightControl = item.ControlToRecalculate;
			Point p = Bounds.Location;
			if (rightControl != null)
			{
				if (item is OptionTextBox)
				{
					// The right control's bounds are made relative to the row origin and then
					// offset by item.m_position. An OptionTextBox gets the narrowed title area;
					// other items get the full area after the icon. Clearing MustRecalcControl
					// afterwards records that the bounds are current.
					rightControl.SetBounds(new Rectangle(m_TitleRect.X - p.X, item.m_position + (m_TitleRect.Y - p.Y), m_TitleRect.Width, m_TitleRect.Height));
				}
				else
				{
					rightControl.SetBounds(new Rectangle(m_clientRect.X - p.X, item.m_position + (m_clientRect.Y - p.Y), m_clientRect.Width, m_clientRect.Height));
				}
				item.m_flags &= ~InternalOptionItemFlags.MustRecalcControl;
			}
			m_row.DrawRightControl(e, m_clientRect, pos);
			if (bChanged)
			{
				ActualDrawObjects.SetTempBackColor(prevColor, prevBrush);
			}
			p.Y += item.m_position;
			if (m_topBorder != null)
			{
				// Each border is a one-pixel line across the full item width, clipped to the paint
				// area before filling.
				Rectangle rect = new Rectangle(p.X, p.Y, itemSize.Width, 1);
				rect.Intersect(e.Clip.Rectangle);
				e.Graphics.FillRectangle(m_topBorder, rect);
			}
			if (m_bottomBorder != null)
			{
				Rectangle rect = new Rectangle(p.X, p.Y + itemSize.Height - 1, itemSize.Width, 1);
				rect.Intersect(e.Clip.Rectangle);
				e.Graphics.FillRectangle(m_bottomBorder, rect);
			}
		}
		internal override void SetAppearanceStyle(UIElementAppearance p, UIThemeStyle colors)
		{
			// Only non-default appearance styles get theme colors here. With
			// AppearanceStyle.Default the appearance is left as it is.
			if (p.AppearanceStyle != AppearanceStyle.Default)
			{
				p.SetBrush(ElementState.Normal, colors.Control, colors.Border, -1);
				p.SetForeColor(ElementState.Normal, colors.Text);
			}
		}

		internal override void SetDefaultAppearance(UIElementAppearance p, UIStyle style)
		{
			UIThemeStyle colors = style.Colors;
			// The base defaults are applied first, so the brush, font, text color, corner radius,
			// alignment and horizontal padding of 5 set below take precedence.
			base.SetDefaultAppearance(p, style);
			p.SetBrush(ElementState.Normal, colors.Control, colors.Border, 1);
			UIText t = p.ValidText(ElementState.Normal);
			t.Font = new Font("Tahoma", 12, FontStyle.Regular);
			t.ForeColor = style.Colors.Text;

			m_roundedCornerRadius = 8;
			TextAlignment = Alignment.Left;
			Padding = new Thickness(5, 0, 5, 0);
		}
	}
}
