using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Renvaren.UIElements.Themes;

namespace Renvaren.UIElements
{
	/// <summary>
	/// A list of colours (the content of UIColorForm): basic colours, or named colour sets where a
	/// click picks one shade of the set.
	/// </summary>
	public class UIColorList : UIListView
	{
		ColorInterface m_colorInterface;
		/// <summary>Index of the chosen colour inside the selected colour set, -1 for none.</summary>
		internal int m_selectionInSet = -1;

		public UIColorList()
		{
			this.BindingContext = new BindingContext();
		}

		protected override void OnInitializeStyle(UIStyle style, string styleName)
		{
			// created before the base style, which may build the data templates
			if (m_colorInterface == null)
				m_colorInterface = new ColorInterface(this, ColorPickerMode.SimpleList, ColorInterface.DefaultColorBoxSize);
			base.OnInitializeStyle(style, styleName);
		}

		[Category("Appearance")]
		public ColorPickerMode ColorMode
		{
			get { return m_colorInterface.m_colorPickerMode; }
			set
			{
				if (value != m_colorInterface.m_colorPickerMode)
				{
					bool showName = m_colorInterface.ShowColorName;
					m_colorInterface = new ColorInterface(this, value, m_colorInterface.ColorBoxSize);
					m_colorInterface.ShowColorName = showName;
					DataTemplate = null;
					SelectedDataTemplate = null;
					ResetDefaultDataTemplates();
					ResetAutoCellSize(true);
				}
			}
		}

		[Category("Appearance")]
		public Size ColorBoxSize
		{
			get { return m_colorInterface.ColorBoxSize; }
			set { ResetAutoSizeValue(); m_colorInterface.ColorBoxSize = value; }
		}

		[Browsable(false)]
		public Color SelectedColor
		{
			get { return m_colorInterface.GetSelectedColor(BindingManager); }
			set { SelectColor(value, true, 0); }
		}

		public ColorObject ColorToObject(Color value)
		{
			return m_colorInterface.ColorToObject(BindingManager, value);
		}

		public void SelectColor(Color value, bool ensureVisible, int animationDelay)
		{
			int indexInSet = -1;
			m_colorInterface.GetColorIndex(value, ref indexInSet, BindingManager);
			m_selectionInSet = indexInSet;
			m_colorInterface.SelectColor(BindingManager, value, ensureVisible, animationDelay);
			m_colorInterface.SetSelectionInColorSet(BindingManager, indexInSet);
		}

		protected override UIControl CreateDefaultDataTemplate(TemplateType type)
		{
			if (m_colorInterface == null)
				return null;
			UIControl c = type == TemplateType.Normal ? m_colorInterface.CreateDataTemplate() : m_colorInterface.CreateSelectedDataTemplate();
			c.SetFlags(ElementInternalFlags.TransparentMouse, true);
			return c;
		}

		/// <summary>In colour-set mode the click also picks the shade under the mouse in the row.</summary>
		protected override internal void OnClick(UIMouseEventArgs e)
		{
			if (m_colorInterface.m_colorPickerMode == ColorPickerMode.ColorSets && CellSize.Width > 0)
			{
				Templates.UIColorSet set = SelectedDataTemplate as Templates.UIColorSet;
				int index = set == null ? -1 : set.ColorIndexAt(e.ContentLocation.X % CellSize.Width);
				if (index >= 0)
				{
					m_selectionInSet = index;
					int old = SelectedIndex;
					ChangeAction action = m_selectionAction;
					base.OnClick(e);
					m_colorInterface.SetSelectionInColorSet(BindingManager, index);
					set.SelectedIndex = index;
					Invalidate();
					if (old == SelectedIndex)
						OnSelectedIndexChanged(new SelectedIndexChangedEventArgs(old, old, ChangeAction.Mouse));
					return;
				}
			}
			base.OnClick(e);
		}
	}
}
namespace Renvaren.UIElements.Templates
{
	using System.Collections.Generic;
	using System.Drawing;

	/// <summary>
	/// Item template of the colour lists: a colour box and, if shown, the colour's name beside it.
	/// </summary>
	public class UIColorItem : UIControl
	{
		Size m_colorBoxSize = ColorInterface.DefaultColorBoxSize;
		Color m_color = Color.Empty;
		bool m_showName = true;

		public UIColorItem() { IsFocusable = false; Layout = new ElementLayout(0); }

		/// <summary>The box width; a height of 0 takes the cell's height.</summary>
		public Size ColorBoxSize { get { return m_colorBoxSize; } set { OnColorBoxSizeChanged(value); } }
		/// <summary>Where the box sits in the cell, when set.</summary>
		public ElementLayout ColorBoxLayout { get; set; } = ElementLayout.Empty;
		/// <summary>Where the name sits in the cell, when set.</summary>
		public ElementLayout LabelLayout { get; set; } = ElementLayout.Empty;

		public bool ShowColorName
		{
			get { return m_showName; }
			set { if (m_showName != value) { m_showName = value; ResetAutoSizeValue(); Invalidate(); } }
		}

		public Color Color
		{
			get { return m_color; }
			set { if (m_color != value) { m_color = value; Invalidate(); } }
		}

		/// <summary>Takes a new box size; true when it changed.</summary>
		public bool OnColorBoxSizeChanged(Size size)
		{
			if (size == m_colorBoxSize) return false;
			m_colorBoxSize = size;
			ResetAutoSizeValue();
			Invalidate();
			return true;
		}

		internal Rectangle BoxRectangle(Rectangle rect, int index)
		{
			Rectangle box = new Rectangle(rect.X + index * (m_colorBoxSize.Width + 2), rect.Y, m_colorBoxSize.Width, m_colorBoxSize.Height > 0 ? m_colorBoxSize.Height : rect.Height);
			if (!ColorBoxLayout.IsEmpty)
			{
				box = ColorBoxLayout.GetBounds(rect.Size);
				box.Offset(rect.X + index * (box.Width + 2), rect.Y);
			}
			box.Y += (rect.Height - box.Height) / 2;
			return box;
		}

		internal static void DrawBox(Graphics g, Rectangle box, Color color, bool selected)
		{
			using (SolidBrush b = new SolidBrush(color))
				g.FillRectangle(b, box);
			g.DrawRectangle(selected ? Pens.White : Pens.DimGray, box.X, box.Y, box.Width - 1, box.Height - 1);
		}

		protected virtual int BoxCount { get { return 1; } }

		/// <summary>The boxes in a row, the name beside them; as high as the name or the box.</summary>
		protected internal override Size Measure(Graphics gx, Size availableSize)
		{
			Size text = MeasureString(gx, m_showName && !string.IsNullOrEmpty(Text) ? Text : "Q");
			int boxes = BoxCount * (m_colorBoxSize.Width + 2);
			return CorrectMeasure(new Size(boxes + (m_showName ? text.Width + 4 : 0), System.Math.Max(text.Height, m_colorBoxSize.Height)));
		}

		protected override void OnPaint(UIPaintEventArgs e, Rectangle rect)
		{
			int right = rect.X;
			for (int i = 0; i < BoxCount; i++)
			{
				Rectangle box = BoxRectangle(rect, i);
				DrawBox(e.Graphics, box, BoxColor(i), IsSelectedBox(i));
				right = box.Right;
			}
			if (m_showName && !string.IsNullOrEmpty(Text))
			{
				Rectangle label = new Rectangle(right + 4, rect.Y, rect.Right - right - 4, rect.Height);
				if (!LabelLayout.IsEmpty)
				{
					label = LabelLayout.GetBounds(rect.Size);
					label.Offset(rect.Location);
				}
				DrawString(e.Graphics, Text, label);
			}
		}

		protected virtual Color BoxColor(int index) { return m_color; }
		protected virtual bool IsSelectedBox(int index) { return false; }
	}

	/// <summary>Item template of a colour set: the set's shades in a row, the chosen one marked, then the set's name.</summary>
	public class UIColorSet : UIColorItem
	{
		List<Color> m_colors;
		int m_selectedIndex = -1;

		public List<Color> ColorList
		{
			get { return m_colors; }
			set { m_colors = value; Invalidate(); }
		}

		/// <summary>The chosen shade's index in the set (-1 for none).</summary>
		public int SelectedIndex
		{
			get { return m_selectedIndex; }
			set { m_selectedIndex = value; Invalidate(); }
		}

		protected override int BoxCount { get { return m_colors == null ? 0 : m_colors.Count; } }
		protected override Color BoxColor(int index) { return m_colors[index]; }
		protected override bool IsSelectedBox(int index) { return index == m_selectedIndex; }

		/// <summary>Index of the shade at x (relative to the cell), or -1.</summary>
		internal int ColorIndexAt(int x)
		{
			x -= ContentRectangle.X;
			int w = ColorBoxSize.Width + 2;
			int i = w > 0 && x >= 0 ? x / w : -1;
			return i < BoxCount ? i : -1;
		}
	}
}
