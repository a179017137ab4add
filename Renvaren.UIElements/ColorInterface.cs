/*
 * Connects a UIListView to a list of ColorObject items and converts between plain Color values and
 * positions in that list. In simple and user-defined modes each item carries one Color. In
 * ColorSets mode each item carries a ColorList, and the chosen entry is a second index inside that
 * set. Lookups take the caller's CurrencyManager on every call instead of storing it, and they
 * assume its List lines up index for index with the view. The template factories build the row
 * controls, and ShowColorName and ColorBoxSize push later changes into the templates already
 * installed on the view.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace Renvaren.UIElements
{
	class ColorInterface
	{
		/// <summary>
		/// Compared by value in both template factories: a new template's ColorBoxSize is set only
		/// when the current size differs from this one.
		/// </summary>
		static public Size DefaultColorBoxSize = new Size(30, 0);
		public ColorPickerMode m_colorPickerMode;
		/// <summary>
		/// Both constructors overwrite this initializer, so the field ends up holding the size
		/// passed to them.
		/// </summary>
		internal Size m_colorBoxSize = DefaultColorBoxSize;
		bool m_bShowColorName = true;
		UIListView m_listView;
		public ColorInterface(UIListView view, ColorPickerMode mode, Size colorBox)
		{
			m_listView = view;
			m_colorBoxSize = colorBox;
			m_colorPickerMode = mode;
			// Any mode other than SimpleList gets the default color sets as its data source,
			// including UserDefined if it is passed here.
			m_listView.DataSource = m_colorPickerMode == ColorPickerMode.SimpleList ? ColorList.DefaultColors : ColorList.DefaultColorSets;
		}
		/// <summary>
		/// Custom data puts the interface in UserDefined mode, which every lookup below treats like
		/// SimpleList by matching each item's Color.
		/// </summary>
		public ColorInterface(UIListView view, ColorList customData, Size colorBox)
		{
			m_listView = view;
			m_colorBoxSize = colorBox;
			m_colorPickerMode = ColorPickerMode.UserDefined;
			m_listView.DataSource = customData;
		}
		/// <summary>
		/// Returns the row of the first item holding col, or -1 when nothing matches or the manager
		/// is null. indexInSet is reset to -1 and is set only in ColorSets mode. For sets A {Red,
		/// Blue} and B {Green}, searching Green returns 1 with indexInSet 0.
		/// </summary>
		public int GetColorIndex(Color col, ref int indexInSet, CurrencyManager m_bindingManager)
		{
			indexInSet = -1;
			if (m_bindingManager != null)
			{
				if (m_colorPickerMode == ColorPickerMode.ColorSets)
				{
					// The loop bound comes from the list view while the items come from the
					// manager, so both must describe the same list.
					for (int i = 0; i < m_listView.DataObjectCount; ++i)
					{
						ColorObject item = (ColorObject)m_bindingManager.List[i];
						if (item.ColorList != null)
						{
							for (int j = 0; j < item.ColorList.Count; ++j)
							{
								if (item.ColorList[j] == col)
								{
									indexInSet = j;
									return i;
								}
							}
						}
					}
				}
				else
				{
					for (int i = 0; i < m_listView.DataObjectCount; ++i)
					{
						if (((ColorObject)m_bindingManager.List[i]).Color == col)
						{
							return i;
						}
					}
				}
			}
			return -1;
		}
		public ColorObject ColorToObject(CurrencyManager m_bindingManager, Color value)
		{
			int indexInSet = -1;
			int index = GetColorIndex(value, ref indexInSet, m_bindingManager);
			if (index >= 0)
			{
				return (ColorObject)m_bindingManager.List[index];
			}

			return ColorObject.Empty;
		}
		public ColorObject GetSelectedColorObject(CurrencyManager m_bindingManager)
		{
			// get the actual index: -1 if it is not valid
			int selIndex = m_listView.SelectedIndex;
			// A SelectedIndex of -1, a null manager or an item that is not a ColorObject all yield
			// ColorObject.Empty.
			if (selIndex >= 0 && m_bindingManager != null)
			{
				object item = m_bindingManager.List[selIndex];
				if (item is ColorObject)
				{
					return (ColorObject)item;
				}
			}
			return ColorObject.Empty;
		}
		public Color GetSelectedColor(CurrencyManager m_bindingManager)
		{

			ColorObject ret = GetSelectedColorObject(m_bindingManager);
			if (!ret.IsEmpty)
			{
				// find the index within color set
				if (m_colorPickerMode == ColorPickerMode.ColorSets)
				{
					// The position inside the set comes from UIColorList's own selection. Any
					// other view type, or no selection in the set, falls through to Color.Empty.
					int indexInSet = m_listView is UIColorList ? ((UIColorList)m_listView).m_selectionInSet : -1;
					if (indexInSet >= 0)
					{
						return ret.ColorList[indexInSet];
					}
				}
				else
				{
					return ret.Color;
				}
			}
			return Color.Empty;
		}
		public void SelectColor(CurrencyManager m_bindingManager, Color value, bool ensureVisible, int animationDelay)
		{
			// Skipping when the value is already the selected color avoids reselecting the row and
			// rerunning its animation.
			if (GetSelectedColor(m_bindingManager) != value)
			{
				// find the index within color set
				int indexInSet = -1;
				int index = GetColorIndex(value, ref indexInSet, m_bindingManager);
				// The set template receives the in-set index and the color before the row is
				// selected. If value is absent from the list, both index and indexInSet are -1.
				if (m_colorPickerMode == ColorPickerMode.ColorSets && m_listView.SelectedDataTemplate is Templates.UIColorSet)
				{
					Templates.UIColorSet template = (Templates.UIColorSet)m_listView.SelectedDataTemplate;
					template.SelectedIndex = indexInSet;
					template.Color = value;
				}
				m_listView.Select(index, ensureVisible, animationDelay);
			}
		}
		public void SetSelectionInColorSet(CurrencyManager m_bindingManager, int setIndex)
		{
			ColorObject ret = GetSelectedColorObject(m_bindingManager);
			// Only ColorSets mode with an in-range setIndex changes anything: with set {Red,
			// Blue}, setIndex 1 assigns Blue to Color and setIndex 2 is ignored.
			if (!ret.IsEmpty && m_colorPickerMode == ColorPickerMode.ColorSets && setIndex >= 0 && setIndex < ret.ColorList.Count)
			{
				ret.Color = ret.ColorList[setIndex];
			}
		}
		public bool ShowColorName
		{
			set
			{
				if (m_bShowColorName != value)
				{
					m_bShowColorName = value;
					if (m_listView.m_dataTemplate != null)
						((Templates.UIColorItem)m_listView.m_dataTemplate).ShowColorName = value;
					if (m_listView.m_selectedDataTemplate != null)
						((Templates.UIColorItem)m_listView.m_selectedDataTemplate).ShowColorName = value;
					// Showing or hiding the name changes each row's content, so the cell size is
					// recomputed and the view repainted.
					m_listView.ResetAutoCellSize(true);
					m_listView.Invalidate();
				}
			}
			get
			{
				return m_bShowColorName;
			}
		}
		public Size ColorBoxSize
		{
			set //only one has the relevant consequence - changes the actual Color box size
			{
				if (m_colorBoxSize != value)
				{
					m_colorBoxSize = value;
					// Becomes true when either template reports through OnColorBoxSizeChanged that
					// its size changed; only then is the cell size recomputed.
					bool allSizesUpdated = false;
					if (m_listView.m_dataTemplate != null)
					{
						if (m_listView.m_dataTemplate is Templates.UIColorItem)
						{
							if (((Templates.UIColorItem)m_listView.m_dataTemplate).OnColorBoxSizeChanged(value))
							{
								allSizesUpdated = true;
							}
						}
					}
					if (m_listView.m_selectedDataTemplate != null)
					{
						if (m_listView.m_selectedDataTemplate is Templates.UIColorItem)
						{
							if (((Templates.UIColorItem)m_listView.m_selectedDataTemplate).OnColorBoxSizeChanged(value))
							{
								allSizesUpdated = true;
							}
						}
					}
					if (allSizesUpdated)
					{
						m_listView.ResetAutoCellSize(true);
					}
				}
			}
			get
			{
				return m_colorBoxSize;
			}
		}
		public UIControl CreateDataTemplate()
		{

			Templates.UIColorItem template;
			// Rows bind Text to ColorName plus either ColorList or Color, depending on the mode.
			// As a side effect, a missing data source is filled with the matching default list.
			if (m_colorPickerMode == ColorPickerMode.ColorSets)
			{
				template = new Templates.UIColorSet();
				template.DataBindings.Add("Text", "ColorName");
				template.DataBindings.Add("ColorList", "ColorList");
				if (m_listView.DataSource == null)
				{
					m_listView.DataSource = ColorList.DefaultColorSets;
				}
			}
			else
			{
				template = new Templates.UIColorItem();
				template.DataBindings.Add("Text", "ColorName");
				template.DataBindings.Add("Color", "Color");
				if (m_listView.DataSource == null)
				{
					m_listView.DataSource = ColorList.DefaultColors;
				}
			}
			template.ShowColorName = m_bShowColorName;
			if (ColorBoxSize != DefaultColorBoxSize)
			{
				template.ColorBoxSize = ColorBoxSize;
			}
			return template;
		}
		/// <summary>
		/// Builds the same template as CreateDataTemplate for the selected row, but leaves the data
		/// source untouched.
		/// </summary>
		public UIControl CreateSelectedDataTemplate()
		{
			Templates.UIColorItem template;
			if (m_colorPickerMode == ColorPickerMode.ColorSets)
			{
				template = new Templates.UIColorSet();
				template.DataBindings.Add("Text", "ColorName");
				template.DataBindings.Add("ColorList", "ColorList");
			}
			else
			{
				template = new Templates.UIColorItem();
				template.DataBindings.Add("Text", "ColorName");
				template.DataBindings.Add("Color", "Color");
			}
			template.ShowColorName = m_bShowColorName;
			if (ColorBoxSize != DefaultColorBoxSize)
			{
				template.ColorBoxSize = ColorBoxSize;
			}
			return template;
		}
	}
}
