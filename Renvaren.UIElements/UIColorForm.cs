/*
 * A borderless form whose content element is a UIColorList, with a UIColorHistory row of recently
 * picked colors placed above it in the same grid cell. A selection in the list reaches
 * OnColorChanged, which raises ColorChanged. For mouse or owner actions it also records the color
 * in the history and, depending on CloseAction, closes the form. The history list is static, so
 * every history element in every form shares it. Clicking a history box routes back through
 * SelectColor. SetListLayout moves the list down by the history row's height once the history has
 * colors and is enabled.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Runtime.CompilerServices;

using Renvaren.Controls.CommonControls;
using Renvaren.Drawing;

namespace Renvaren.UIElements
{
    /// <summary>
    /// Display custom color lists.
    /// </summary>
    [ToolboxItem(false)]
    [DesignTimeVisible(false)]
    public class UIColorForm : UIBaseForm
    {
        private ColorFormClose							m_close;
        private UIColorHistory							m_colorHistory;
        private bool									m_enableColorHistory = true;

        /// <summary>
        /// UIColorForm constructor
        /// </summary>
        public UIColorForm()
        {
        }

        /// <summary>
        /// Method called after the form is initialized.
        /// </summary>
        protected override void OnInitializeComponent()
        {
            UIColorHistory colorHistory = ColorHistoryElement;

            // remove the title bar on the form
            ShowTitleBar(false);

            // turn off the animation
            ColorListElement.AnimationDelay = 0;

            // add color history element
            Children.Add(colorHistory);
            colorHistory.GridLocation = ColorListElement.GridLocation;

            SetListLayout();
        }


        /// <summary>
		/// Adds the buttons to the button bar according to the <see cref="CloseAction"/>.
		/// </summary>
        protected override void OnInitializeButtonBar(UIBaseForm.UIFormButtons buttonNar)
        {
            // CloseByOKCancel gets OK and Cancel. CloseBySelectionAndCloseButton gets a single
            // Close button of type ButtonCancel. CloseBySelection adds no buttons, because
            // OnColorChanged closes the form on selection.
            if (m_close == ColorFormClose.CloseByOKCancel)
            {
                buttonNar.AddButton(FormButtonsType.ButtonOK, "OK", HAlignment.Left);
                buttonNar.AddButton(FormButtonsType.ButtonCancel, "Cancel", HAlignment.Right);
            }
			else if (m_close == ColorFormClose.CloseBySelectionAndCloseButton)
			{
				buttonNar.AddButton(FormButtonsType.ButtonCancel, "Close", HAlignment.Center);
			}
        }

        /// <summary>
        /// Convert <see cref="Color"/> to <see cref="ColorObject"/>. <see cref="ColorObject"/> contains localized color label.
        /// </summary>
        public ColorObject ColorToObject(Color value)
		{
			// With no children the form has not been built yet, so it is built first with an empty
			// size, letting the list's own conversion with its localized labels be used.
			if(Children.Count == 0)
				InitializeComponent(Size.Empty);
			
			if(Children.Count > 0)
                return ColorListElement.ColorToObject(value);

			// default color to label conversion
			ColorList colors = ColorList.DefaultColors;
			// Fallback linear search of the default colors by exact Color equality. The first
			// match wins, and ColorObject.Empty is returned when nothing matches.
			for(int i = 0; i < colors.Count; i++)
			{
				if(colors[i].Color == value)
				{
					return colors[i];
				}
			}

			return ColorObject.Empty;
		}
        
        #region Color history

        private void SetListLayout()
        {
            if(Children.Count > 0)
            {
                int height = (ColorListElement.Height + ColorListElement.Margin.Vertical); // to cover resize issue
                int spacing = 0;
                if (height == 0)
                    height = 150;

                // When shown, the history row is pinned to the top at the box height, and the list
                // gets a top margin of Padding.Top plus that height. For example, a padding of 5
                // and 25 px boxes start the list 30 px down. Otherwise spacing stays 0 and the
                // list fills the whole area.
                if (ShowColorHistory)
                {
                    int boxSize = ColorHistoryElement.BoxSize.Height;
                    spacing = Padding.Top + boxSize;
                    m_colorHistory.Layout = new ElementLayout(HAlignment.Stretch, VAlignment.Top, Thickness.Empty, new Size(0, boxSize));
                    m_colorHistory.Visible = true;
                }
                else
                {
                    m_colorHistory.Visible = false;
                }

                ColorListElement.Layout = new ElementLayout(HAlignment.Stretch, VAlignment.Stretch, new Thickness(0, spacing, 0, 0), Size.Empty);
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether to show color history.
        /// </summary>
        public bool EnableColorHistory
        {
            get { return m_enableColorHistory; }
            set
            {
                // The layout is recomputed only on an actual change, which AddToHistory relies on
                // by toggling the field first.
                if (m_enableColorHistory != value)
                {
                    m_enableColorHistory = value;
                    SetListLayout();
                    Invalidate();
                }
            }
        }
        /// <summary>
        /// Gets or sets a strategy how to close the form.
        /// </summary>
        public ColorFormClose CloseAction
        {
            get { return m_close; }
            set { m_close = value; }
        }

        /// <summary>
        /// Gets the minimum <see cref="Size"/>, in pixels, of the form.
        /// </summary>
        public override Size MinimalFormSize
        {
            get
            {
                // A width of 0 means the size has not been computed. It is computed once, after
                // initialization, and cached. Example: buttons 60 wide, 2 buttons, spacing 5 give
                // 60*2+5*3 = 135. The base width is 250+2*5 = 260, so 260 is kept. The height adds
                // row 0's value, or the title's top padding when that row is hidden, then row 2's
                // value, or the button bar's bottom padding, and padding is added last.
                if (m_minFormSize.Width == 0)
                {
                    if (bInitialized)
                    {
                        int spacing, count, width;
                        spacing = ButtonBar.Padding.Bottom;
                        count = ButtonBar.Children.Count;
                        width = ButtonBar.ButtonWidth * count + spacing * (count + 1);

                        m_minFormSize = new Size(250, 250);
                        m_minFormSize.Width += 2 * spacing;
                        m_minFormSize.Height += (Rows[0].Visible) ? (int)Rows[0].Value : Title.Padding.Top;
                        m_minFormSize.Height += (Rows[2].Visible) ? (int)Rows[2].Value : ButtonBar.Padding.Bottom;
                        if (m_minFormSize.Width < width)
                            m_minFormSize.Width = width;

                        m_minFormSize = AddPadding(m_minFormSize);

                    }
                }

                return m_minFormSize;
            }
        }

        /// <summary>
        /// Gets the element that displays the color history.
        /// </summary>
        public UIColorHistory ColorHistoryElement
        {
            get
            {
                if (m_colorHistory == null)
                {
                    // Created lazily with a 25 px tall row; SetListLayout later replaces this
                    // layout with the box height.
                    m_colorHistory = new UIColorHistory(this);
                    m_colorHistory.Layout = new ElementLayout(HAlignment.Stretch, VAlignment.Top, Thickness.Empty, new Size(0, 25));
                }

                return m_colorHistory;
            }
        }

        /// <summary>
        /// Gets the <see cref="UIColorList"/> element.
        /// </summary>
        public UIColorList ColorListElement
        {
            get
            {
                // The cast holds because CreateContentElement returns a UIColorList; an override
                // returning another type would make this throw.
                return (UIColorList)ContentElement;
            }
        }

        /// <summary>
        /// Creates a new instance of the <see cref="UIColorList"/> element that represents the content element.
        /// </summary>
        protected override UIControl CreateContentElement()
        {
            UIColorList list = new UIColorList();
            list.Layout = new ElementLayout(HAlignment.Stretch, VAlignment.Center, Thickness.Empty, new Size(0, 150));
            list.Name = "ColorList";
            // Every selection change in the list flows into OnColorChanged, which drives history
            // and closing.
            list.SelectedIndexChanged += new SelectedIndexChangedEventHandler(OnColorChanged);
            return list;
        }

        /// <summary>
        /// Gets or sets the size oh the historical color boxes.
        /// </summary>
        public Size HistoryColorBoxSize
        {
            get { return ColorHistoryElement.BoxSize; }
            set { ColorHistoryElement.BoxSize = value; }
        }
        #endregion
        #region Color list
        /// <summary>
        /// Inits the color picker with the specified colors and mode.
        /// </summary>
        public void InitColorPicker(ColorList colors, ColorPickerMode mode)
        {
            // The colors are copied into an object list for DataSource, and the cell size is reset
            // so it fits the new set and mode.
            List<object> items = new List<object>();
            foreach (ColorObject color in colors)
                items.Add(color);

            UIColorList list = ColorListElement;
            list.ColorMode = mode;
            list.DataSource = items;
            list.ResetAutoCellSize(true);
        }
        #endregion
        /// <summary>
        /// Determines whether the color history should be displayed.
        /// </summary>
        public bool ShowColorHistory
        {
            get
            {
                // Because the history is static, a new form shows the row at once if any form has
                // recorded a color before.
                return (m_enableColorHistory && ColorHistoryElement.ColorCount > 0);
            }	
        }


        private Rectangle GetContainerBounds(ElementLayout layout)
        {
            if (Parent != null)
                return layout.GetBounds(Parent.ContentSize);

            Rectangle rcContent = ContentRectangle;
            Rectangle rcBound = layout.GetBounds(rcContent.Size);

            Point pt = rcContent.Location;
            rcBound.Offset(pt.X, rcContent.Location.Y);
            return rcBound;
        }

        #region Events
        private SelectedIndexChangedEventHandler		m_colorChanged;
        /// <summary>
        /// Occurs when the color has changed.
        /// </summary>
        public event SelectedIndexChangedEventHandler ColorChanged
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add
            {
                this.m_colorChanged = (SelectedIndexChangedEventHandler)System.Delegate.Combine(this.m_colorChanged, value);
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove
            {
                this.m_colorChanged = (SelectedIndexChangedEventHandler)System.Delegate.Remove(this.m_colorChanged, value);
            }
        }

        /// <summary>
        /// Raises the <see cref="ColorChanged"/> event.
        /// </summary>
        protected virtual void OnColorChanged(object sender, SelectedIndexChangedEventArgs e)
		{

			// Subscribers are notified for every change, including keyboard ones; history and
			// closing only follow Mouse or Return actions.
			if (m_colorChanged != null)
				m_colorChanged(this, e);

            if (e.ChangeAction == ChangeAction.Mouse || e.ChangeAction == ChangeAction.Return)
            {
                Color col = ColorListElement.SelectedColor;
                // Colors with zero alpha are never recorded in the history.
                if (col.A != 0)
                {
                    AddToHistory(col);
                }

                if (m_close == ColorFormClose.CloseBySelection || m_close == ColorFormClose.CloseBySelectionAndCloseButton)
                {
                    CloseForm();
                }
            }
		}

        /// <summary>
        /// Adds color to history.
        /// </summary>
        protected void AddToHistory(Color col)
        {
            ColorHistoryElement.AddToHistory(col);
            // must update layout when we show the list first time
            // (sometimes GetOptimalGroupItemSize results in height > width)
            if (m_colorHistory.ColorCount == 1 && m_enableColorHistory)
            {
                // On the first recorded color the row must appear. Clearing the field and then
                // setting the property to true gets past the setter's equality check, so
                // SetListLayout runs and the row becomes visible.
                m_enableColorHistory = false;
                EnableColorHistory = true;
                ColorHistoryElement.Invalidate();
            }
        }

        #endregion

        private void SelectColor(Color col, ChangeAction action)
        {
            UIColorList list = ColorListElement;
            int index = list.SelectedIndex;
            // The action is stored on the list only for the duration of the call, so the list's
            // change notification carries it, then it is reset to None.
            list.m_selectionAction = action;
            list.SelectColor(col, true, 0);
            list.m_selectionAction = ChangeAction.None;
            
            // If the index is unchanged and valid, OnColorChanged is called directly, so
            // re-picking the current color still updates the history and closes the form.
            if (index == list.SelectedIndex && index >= 0)
            {
                OnColorChanged(list, new SelectedIndexChangedEventArgs(index, index, action));
            }
        }

        /// <summary>
        /// Raises the ButtonPressed event.
        /// </summary>
        protected override void OnButtonPressed(FormButtonPressedEventArgs e)
        {
            base.OnButtonPressed(e);
        }

        #region Paint
        internal override void SetDefaultAppearance(UIElementAppearance p, Renvaren.UIElements.Themes.UIStyle style)
		{
			// Sets the default frame and padding and, when a style is supplied, adds a brush style
			// for the embedded color list element.
			UIBrush bg = (UIBrush)p.Background;
			bg.BackColor = SystemColors.Control;
			bg.BorderColor = SystemColors.WindowFrame;
			bg.BorderThickness = 1;
			Padding = new Thickness(5, 5);

            if (style != null)
            {
                Themes.UIStyle child;
                if((child = style.AddElementStyle("ColorListElement")) != null)
                {
                    Themes.UIBaseStyle child2 = child.AddBrushStyle("NormalBackground");
                    child2.Add("BackColor", SystemColors.Window);
                    child2.Add("BorderColor", Color.FromArgb(130, 130, 130));
                    child2.Add("BorderThickness", 1);
                }
            }
		}
		#endregion

        #region UIColorHistory
        /// <summary>
        /// Displays colors that have been recently selected. 
        /// </summary>
        public class UIColorHistory : UIControl
        {
            private UIColorForm m_colorForm;
            private const int HISTORY_COUNT = 10;
            /// <summary>
            /// Static, so it is shared by all instances and forms. It is created on the first
            /// AddToHistory with a capacity of HISTORY_COUNT.
            /// </summary>
            private static ColorHistory		m_colorHistory;	// list of all selected colors
            /// <summary>
            /// Not const because Scale multiplies it together with the box size.
            /// </summary>
            private int						HISTORY_COLORS_MARGIN_W = 5;
            private Size		m_historyBoxSize = new Size(25, 25);
            private Pen m_borderPen;
            private Pen m_whitePen;

            /// <summary>
            /// Initializes a new instance of the UIColorHistory class.
            /// </summary>
            public UIColorHistory(UIColorForm colorForm)
            {
                m_colorForm = colorForm;
                IsFocusable = false;
            }

            /// <summary>
            /// Releases the resources used by the element.
            /// </summary>
            protected override void Dispose(bool disposing)
            {
                base.Dispose (disposing);

                // The pens are disposed after the base, and OnPaint recreates them lazily if
                // painting happens again.
                if(m_whitePen != null)
                    m_whitePen.Dispose();

                if(m_borderPen != null)
                    m_borderPen.Dispose();

                m_whitePen = null;
                m_borderPen = null;

            }
        
            /// <summary>
            /// Add a color to history.
            /// </summary>
            /// <param name="col">color to add.</param>
            public void AddToHistory(Color col)
            {
                if (m_colorHistory == null)
                    m_colorHistory = new ColorHistory(HISTORY_COUNT);

                m_colorHistory.Add(col, true);
                Invalidate();
            }

            #region Properties

            /// <summary>
            /// Gets or sets the size of the box with historical colors.
            /// </summary>
            public Size BoxSize
            {
                get { return m_historyBoxSize; }
                set { m_historyBoxSize = value; }
            }

            /// <summary>
            /// Gets the number of the colors in the history.
            /// </summary>
            public int ColorCount
            {
                get
                {
                    if (m_colorHistory != null)
                        return m_colorHistory.Count;
                    return 0;
                }
            }
            #endregion

            /// <summary>
            /// Scales the element. 
            /// </summary>
            internal override void Scale(SizeF factor, System.Windows.Forms.BoundsSpecified specified)
            {
                base.Scale(factor, specified);

                if(specified != System.Windows.Forms.BoundsSpecified.None)
                {
                    // Example: a factor of 2 turns the margin 5 into 10 and 25x25 boxes into
                    // 50x50. The int casts truncate fractional results.
                    HISTORY_COLORS_MARGIN_W = (int)(HISTORY_COLORS_MARGIN_W * factor.Width);
                    m_historyBoxSize = new Size((int)(m_historyBoxSize.Width * factor.Width), (int)(m_historyBoxSize.Height * factor.Height));
                }
            }

            /// <summary>
            /// Raises the OnPaint event.
            /// </summary>
            protected override void OnPaint(UIPaintEventArgs e, Rectangle rect)
			{
                Graphics gr = e.Graphics;
		
				if (m_borderPen == null)
                    m_borderPen = new Pen(Color.FromArgb(60, 60, 60));

                if (m_whitePen == null)
                    m_whitePen = new Pen(Color.White);

                int boxWidth = m_historyBoxSize.Width;
                // The box height is the row height minus one so the outer border's bottom edge
                // stays inside rect; the width comes from BoxSize.
                int boxHeight = (rect.Height)-1;

				int x = rect.Left;
                int y = rect.Top;

                // Colors are drawn from the highest index down, left to right; a box that would
                // cross the right edge is skipped. Each box gets a dark outer border, a fill inset
                // by 1 px, and a white inner frame.
                for (int i = m_colorHistory.Count - 1; i >= 0; i--)
                {
                    if (x + boxWidth <= rect.Right)
                    {
                        SolidBrush brush = new SolidBrush(m_colorHistory.Get(i));

                        Rectangle r = new Rectangle(x, y, boxWidth, boxHeight);

                        gr.DrawRectangle(m_borderPen, r);
                        r.Inflate(-1, -1);
                        gr.FillRectangle(brush, r);
                        
                        gr.DrawRectangle(m_whitePen, r);

                        brush.Dispose();
                        brush = null;

                        x += boxWidth + HISTORY_COLORS_MARGIN_W;
                    }
                }
			}

            /// <summary>
            /// Raises the MouseDown event.
            /// </summary>
            protected internal override void OnMouseDown(UIMouseEventArgs e)
            {
                if (!e.MouseInElement(this))
                    return;

                if (m_colorForm != null)
                {
                    Point pt = e.Location;

                    // Each slot is box width plus margin. For example, with 25+5 = 30, X = 65
                    // gives slot 2 and an offset of 5, which is below the content height, so it
                    // counts as a hit. The slot is then mirrored to Count-1-2 to match the
                    // reversed drawing order.
                    int boxSize = m_historyBoxSize.Width + HISTORY_COLORS_MARGIN_W;
                    int pos = pt.X;
                    int index = pos / boxSize;
                    int height = this.ContentSize.Height;

                    if (pos % boxSize < height)
                    {
                        index = m_colorHistory.Count - 1 - index;
                        if (index >= 0 && index < m_colorHistory.Count)
                        {
                            Color col = m_colorHistory.Get(index);
                            if (!col.IsEmpty)
                            {
                                m_colorForm.SelectColor(col, ChangeAction.Mouse);
                            }
                        }
                    }
                }
                else
                    base.OnMouseDown(e);
            }

        }
        #endregion
	}
}
