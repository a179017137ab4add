using System;
using System.ComponentModel;
using Renvaren.Drawing;
using System.Drawing;
using System.Windows.Forms;
using Renvaren.UIElements.Themes;
namespace Renvaren.UIElements
{
	/// <summary>
	/// Skeleton of form display. It has title area, content area and button bar.
	/// </summary>
	[ToolboxItem(false), DesignTimeVisible(false)]
	public abstract class UIBaseForm : UIGridPanel
	{
		#region UICase-specific members
		/// <summary>
		/// The title, button bar and content are created lazily by their properties.
		/// </summary>
		private UILabel m_title = null;
		private UIFormButtons m_buttonBar = null;
		/// <summary>
		/// <c>True</c> after component was initialized.
		/// </summary>
		protected bool bInitialized;
		/// <summary>
		/// Guards against scaling to the current DPI more than once.
		/// </summary>
		private bool bScaled = false;
		private UIControl m_contentElement;
		/// <summary>
		/// Creates the main content element of the form.
		/// </summary>
		/// <returns>Content element</returns>
		protected abstract UIControl CreateContentElement();
		/// <summary>
		/// Create new <see cref="UIElements.UIBaseForm"/>
		/// </summary>
		public UIBaseForm()
		{
			// Three fixed rows: title (20 px), content (automatic) and button bar (30 px), all in
			// one automatic column. InitializeComponent later replaces the title and button
			// heights.
			Rows.Add(new GridLinePosition(20));
			Rows.Add(new GridLinePosition(0));
			Rows.Add(new GridLinePosition(30));
			Columns.Add(new GridLinePosition(0));
		}
		/// <summary>
		/// <see cref="T:Renvaren.UIElements.UILabel">Title</see> of the form.
		/// </summary>
		public UILabel Title
		{
			get
			{
				if(m_title == null)
				{
					m_title = new UILabel();
					m_title.Name = "Title";
					m_title.AutoSize = false;
					m_title.Layout = ElementLayout.Empty;
					m_title.Padding = new Thickness(5,5,5,0);
					m_title.Font = new Font("Tahoma", 12, FontStyle.Regular);
					m_title.ForeColor = Color.DarkGray;
					m_title.ForeShadow = Color.White;
					m_title.TextAlignment = Alignment.LeftBottom;
				}
				return m_title;
			}
		}
		/// <summary>
		/// Cached minimal form size
		/// </summary>
		protected Size m_minFormSize = Size.Empty;
		/// <summary>
		/// Minimal form size calculated from buttons and layout
		/// </summary>
		public virtual Size MinimalFormSize
		{
			get
			{
				// Computed once after initialization and cached while Width is nonzero. Before
				// initialization it stays empty.
				if(m_minFormSize.Width == 0 && bInitialized)
				{
					int buttonCount = ButtonBar.Children.Count;
					// Minimum width needed to fit all buttons side by side, with a 5 px gap each,
					// scaled for DPI.
					int maxButtonWidth = (ButtonBar.ButtonWidth + Constants.DPIScaleX(5)) * buttonCount;

					m_minFormSize =  ContentElement.DesiredSize;
					m_minFormSize.Width +=  Constants.DPIScaleX(10);
					// A hidden title or button row still reserves its padding.
					m_minFormSize.Height += Rows[0].Visible ? (int)Rows[0].Value : Title.Padding.Top;
					m_minFormSize.Height += Rows[2].Visible ? (int)Rows[2].Value : ButtonBar.Padding.Bottom;
					if(m_minFormSize.Width < maxButtonWidth)
						m_minFormSize.Width = maxButtonWidth;
					m_minFormSize = AddPadding(m_minFormSize);
				}
				
				return m_minFormSize;
			}
		}
		protected void ScaleToCurrentDpi()
		{
			// On QVGA, or when already scaled, this only marks the form as scaled without changing
			// sizes.
			if(!bScaled && !Constants.IsQVGA)
			{
				SizeF transform = new SizeF(Constants.X_DPIScale, Constants.Y_DPIScale);
				Scale(transform, BoundsSpecified.All);
			}
			else
				bScaled = true;
		}
		internal override void Scale(SizeF factor, BoundsSpecified specified)
		{
			// Scaling before initialization is ignored, so bScaled stays false and a later call
			// can still scale.
			if(bInitialized)
			{
				bScaled = true;
				base.Scale(factor, specified);
				Size btnSize = ButtonBar.ButtonSize;
				// Button size is scaled separately because the buttons are sized by ButtonSize,
				// not by grid lines.
				ButtonBar.ButtonSize = new Size((int) (btnSize.Width * factor.Width), (int) (btnSize.Height * factor.Height));
			}
		}
		/// <summary>
		/// Bottom button bar
		/// </summary>
		public UIFormButtons ButtonBar
		{
			get
			{
				if(m_buttonBar == null)
				{
					m_buttonBar = new UIFormButtons(this);
					m_buttonBar.Layout = ElementLayout.Empty;
					m_buttonBar.Padding = new Thickness(5, 5, 5, 5);
				}
				return m_buttonBar;
			}
		}
		/// <summary>
		/// Main content area
		/// </summary>
		public UIControl ContentElement
		{
			get
			{
				if(m_contentElement == null)
					m_contentElement = CreateContentElement();
				return m_contentElement;
			}
		}
		#endregion
		
		#region Public members
		/// <summary>
		/// Close form (if displayed in separate window, close it)
		/// </summary>
		public void CloseForm()
		{
			// When hosted in its own container, the whole container is hidden instead of only this
			// element.
			if(IsContainersPanel)
				ElementContainer.Visible = false;
			else
				Visible = false;
		}
		/// <summary>
		/// Must be called first to initialize specific controls on form
		/// </summary>
		/// <param name="parent"></param>
		/// <param name="desiredSize"></param>
		public void InitializeComponent(UIControl parent, Size desiredSize)
		{
			SetContainer(parent.ElementContainer, parent);
			InitializeComponent(desiredSize);
		}
		/// <summary>
		/// Must be called first to initialize specific controls on form
		/// </summary>
		/// <param name="desiredSize"></param>
		public void InitializeComponent(Size desiredSize)
		{
			Renvaren.UIElements.Controls.UIElementControl container = ElementContainer;
			if(!bInitialized)
			{
				{
					if(container != null)
					{
						UIFormButtons btnBar = ButtonBar;
						bInitialized = true;
						container.Hide();
						container.m_bSuspendLayout ++;

						Children.Add(Title);
						Title.GridLocation = new GridLocation(0, 0, 1, 1);

						Children.Add(ContentElement);
						ContentElement.GridLocation = new GridLocation(0, 1, 1, 1);

						OnInitializeComponent();
						if(btnBar != null)
						{
							Children.Add(btnBar);
							btnBar.GridLocation = new GridLocation(0, 2, 1, 1);
							OnInitializeButtonBar(btnBar);
							if(btnBar.Children.Count > 0)
							{
								btnBar.Columns = btnBar.Children.Count;
								btnBar.SetFlags(ElementInternalFlags.RearrangePanel, true);
							}
							OnButtonBarChanged();
						}

						ScaleToCurrentDpi();	// must be called after all button are added (so we scale them as well)
						
						Rows[0].Value = Title.FontHeight + Title.Padding.Vertical;
						if(btnBar != null)
							Rows[2].Value = ButtonBar.ButtonSize.Height + ButtonBar.Padding.Vertical;
						container.m_bSuspendLayout--;
						if(container.m_bSuspendLayout == 0)
							this.UpdateLayout();

						Rearrange(false);

						Size = (desiredSize == Size.Empty ? MinimalFormSize : desiredSize);

						container.Show();
						if(ContentElement.IsFocusable)
							ContentElement.Focus();
					}
				}
			}
		}
		/// <summary>
		/// Called after visibility was changed
		/// </summary>
		/// <param name="e"></param>
		protected internal override void OnVisibleChanged(EventArgs e)
		{
			base.OnVisibleChanged (e);
			// Focus returns to the content whenever the form becomes visible.
			if(Visible && ContentElement.IsFocusable)
				ContentElement.Focus();
		}
		/// <summary>
		/// To be overriden in child classess, initialize button bar here by adding children buttons
		/// </summary>
		/// <param name="parent">Button bar control</param>
		protected virtual void OnInitializeButtonBar(UIFormButtons parent)
		{
		}
		/// <summary>
		/// Called when button bar parent is changed (is added or removed from it)
		/// </summary>
		protected virtual void OnButtonBarChanged()
		{
			// Row 2 holds the button bar and is hidden when the bar has no buttons.
			if(ButtonBar.Children.Count == 0)
				ShowRow(2, false);
			else
				ShowRow(2, true);
		}
		/// <summary>
		/// To be overriden in child classes, used to initialize components
		/// </summary>
		protected virtual void OnInitializeComponent()
		{
		}
		/// <summary>
		/// Show or hide title bar
		/// </summary>
		/// <param name="bShow">True for show, false for hide</param>
		public void ShowTitleBar(bool bShow)
		{
			ShowRow(0, bShow);
		}
		#endregion
		/// <summary>
		/// Must draw each element and all its children
		/// </summary>
		/// <param name="e">Parameters passed to paint method</param>
		/// <param name="pos">Position of top left corner of actuall area (can be outside visible area) to draw to</param>
		internal override void DrawElement(UIPaintEventArgs e, Point pos)
		{
			// Lazy initialization: a form that is painted before any InitializeComponent call
			// initializes itself at its current size.
			if(Children.Count == 0)
				InitializeComponent(Size);
			base.DrawElement (e, pos);
		}
		
		#region Button class
		/// <summary>
		/// Class to store buttons
		/// </summary>
		public class UIFormButtons : UIUniformGrid
		{
			/// <summary>
			/// One slot per FormButtonsType value; the slots are indexed by casting the enum to
			/// int.
			/// </summary>
			private const int FormButtonCount = 4;
			private UIBaseForm m_owner;
			private UIButton[] m_buttons = new UIButton[FormButtonCount];
			private Size m_buttonSize = new Size(65, 25);
			/// <summary>
			/// Constructor
			/// </summary>
			/// <param name="owner">Owner control</param>
			public UIFormButtons(UIBaseForm owner)
			{
				m_owner = owner;
				Rows = 1;
				Name = "FormButtons";
				SetFlags(ElementInternalFlags.TransparentMouse, true);
			}
			/// <summary>
			/// Returns button for selected form action
			/// </summary>
			/// <param name="id">Form action id</param>
			/// <returns>Form action button</returns>
			public UIButton Button(FormButtonsType id)
			{
				// Buttons are created hidden on first request and reused afterwards. The id must
				// map to an index in 0..3.
				if(m_buttons[(int) id] == null)
				{
					m_buttons[(int) id] = new UIButton();
					m_buttons[(int) id].Visible = false;
					m_buttons[(int) id].Name = id.ToString();
					m_buttons[(int) id].Layout = new ElementLayout(HAlignment.Center, VAlignment.Bottom, Thickness.Empty, m_buttonSize);
					m_buttons[(int) id].Click += new UIMouseEventHandler(OnButtonPressed);
				}	
				return m_buttons[(int)id];
			}
			/// <summary>
			/// Show or hide selected form action button by adding/removing it from button bar
			/// </summary>
			/// <param name="id">Form action id</param>
			/// <param name="text">Text of the button</param>
			/// <param name="hAlignment">Button horizontal alignment</param>
			public UIButton AddButton(FormButtonsType id, string text, HAlignment hAlignment)
			{
				UIButton ctrl = Button(id);
				Children.Add(ctrl);
				if(hAlignment != ctrl.HorizontalAlignment)
					ctrl.Layout = new ElementLayout(hAlignment, VAlignment.Bottom, Thickness.Empty, m_buttonSize);
				// Text is set only when the button has none, so text that was set earlier is kept.
				if(string.IsNullOrEmpty(ctrl.Text))
					ctrl.Text = text;
				ctrl.Visible = true;
				return ctrl;
			}
			/// <summary>
			/// Removes the buttons from the bar but keeps the cached instances in m_buttons.
			/// </summary>
			public void RemoveButtons()
			{
				Children.Clear();
			}
			/// <summary>
			/// Button width for all buttons
			/// </summary>
			public int ButtonWidth
			{
				get {return m_buttonSize.Width;}
				set
				{
					if(m_buttonSize.Width != value)
					{
						m_buttonSize = new Size(value, m_buttonSize.Height);
						// Resizes every created button, including ones not currently in the bar.
						for(int i = 0; i < FormButtonCount; i++)
							if(m_buttons[i] != null)
								m_buttons[i].Size = m_buttonSize;
						m_owner.OnButtonBarChanged();
					}
				}
			}
			/// <summary>
			/// Buttons size (all buttons are of the same size)
			/// </summary>
			public Size ButtonSize
			{
				get {return m_buttonSize;}
				set
				{
					if(m_buttonSize != value)
					{
						m_buttonSize = value;
						for(int i = 0; i < FormButtonCount; i++)
							if(m_buttons[i] != null)
								m_buttons[i].Size = m_buttonSize;
						m_owner.OnButtonBarChanged();
					}
				}
			}
			/// <summary>
			/// Called after a button is pressed
			/// </summary>
			/// <param name="sender">Pressed button</param>
			private void OnButtonPressed(object sender, UIMouseEventArgs e)
			{
				// Slots 0..3 map to OK, Cancel, Custom1 and Custom2.
				if(sender == m_buttons[3])
					m_owner.OnButtonPressed(new FormButtonPressedEventArgs(FormButtonsType.ButtonCustom2));
				else if(sender == m_buttons[2])
					m_owner.OnButtonPressed(new FormButtonPressedEventArgs(FormButtonsType.ButtonCustom1));
				else if(sender == m_buttons[0])
					m_owner.OnButtonPressed(new FormButtonPressedEventArgs(FormButtonsType.ButtonOK));
				else if(sender == m_buttons[1])
					m_owner.OnButtonPressed(new FormButtonPressedEventArgs(FormButtonsType.ButtonCancel));
            }
            internal override void SetAppearanceStyle(UIElementAppearance p, UIThemeStyle colors)
            {
                if (m_buttons != null)
                {
                    foreach (UIButton b in m_buttons)
                        if (b != null)
                            b.SetAppearanceStyle(colors);
                }
            }
		}
		#endregion
		#region Button Pressed event
		/// <summary>
		/// Called after a button is pressed
		/// </summary>
		public event FormButtonPressedHandler ButtonPressed;
		/// <summary>
		/// Called after a button is pressed.
		/// </summary>
		/// <param name="e">event parameters</param>
		protected virtual void OnButtonPressed(FormButtonPressedEventArgs e)
		{
			// Subscribers run before the form closes; every button press closes the form.
			if(ButtonPressed != null)
				ButtonPressed(this,e);
			CloseForm();
		}
        #endregion

		#region Appearance
        internal override void SetAppearanceStyle(UIElementAppearance p, UIThemeStyle colors)
        {
            base.SetAppearanceStyle(p, colors);
            if (p.AppearanceStyle != Renvaren.UIElements.AppearanceStyle.Default)
            {
                // Background is the control colour shifted by 40. If that yields pure white, a
                // light grey is used so the form stays distinguishable.
                Color backColor = UIThemeStyle.GetColor(40, colors.Control);
                if (backColor == Color.White)
                    backColor = Color.FromArgb(0xF0, 0xF0, 0xF0);
                p.SetWindowApparence(colors, -1, false);
                p.Background.BackColor = backColor;
                if (m_title != null)
                    m_title.ForeColor = UIThemeStyle.GetColor(-40, colors.Control);
            }
		}
        /// <summary>
        /// Same lightening as above but with a darker grey fallback and a different window
        /// appearance argument.
        /// </summary>
        internal override void SetDefaultAppearance(UIElementAppearance p, UIStyle style)
        {
            Color backColor = UIThemeStyle.GetColor(40, style.Colors.Control);
            if (backColor == Color.White)
                backColor = Color.FromArgb(0xDC, 0xDC, 0xDC);
            p.SetWindowApparence(style.Colors, 1, false);
            p.Background.BackColor = backColor;
        }
		#endregion
	}
}
