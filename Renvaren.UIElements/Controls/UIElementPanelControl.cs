using System;
using System.Windows.Forms;
using System.ComponentModel;
using System.Drawing;
using System.ComponentModel.Design;
using Renvaren.UIElements;
using Renvaren.UIElements.Controls.Design;

namespace Renvaren.UIElements.Controls
{
	/// <summary>
	/// Represents a SmartDevice UIElements panel container control.
	/// </summary>
    [Designer(typeof(UIElementPanelControlDesigner), typeof(IDesigner))]
    public class UIElementPanelControl : UIElementControl
	{
		private UIPanel m_panel;
		private PanelType m_panelType;

		/// <summary>
		/// Initializes a new instance of the <see cref="UIElementPanelControl"/> class.
		/// </summary>
		public UIElementPanelControl()
			: base(new UIPanel())
		{
			// The base constructor stores the panel, so it is read back through UIControl rather
			// than kept from the argument.
			m_panel = (UIPanel) UIControl;
			m_panel.BackColor = SystemColors.Window;
			m_panel.m_baseAppearance.AppearanceStyle = AppearanceStyle.Default;
			Size = m_panel.DefaultSize;
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="UIElementPanelControl"/> class.
		/// </summary>
		/// <param name="panel">The panel element to be controled.</param>
		public UIElementPanelControl(UIPanel panel)
			: base(panel)
		{
			m_panel = (UIPanel) UIControl;
			
			// A supplied panel keeps its own background; only a panel with no normal background
			// gets the window colour and default style.
			if (m_panel.NormalBackground.IsNULL)
			{
				m_panel.BackColor = SystemColors.Window;
				m_panel.m_baseAppearance.AppearanceStyle = AppearanceStyle.Default;
			}
			Size = m_panel.DefaultSize;
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="UIElementPanelControl"/> class.
		/// </summary>
		/// <param name="panelType">Type of the panel.</param>
		public UIElementPanelControl(PanelType panelType)
			: base(CreatePanel(panelType))
		{
			// The panel type field records the kind of panel that CreatePanel built.
			m_panelType = panelType;
			m_panel = (UIPanel)UIControl;
			Size = m_panel.DefaultSize;
		}

		/// <summary>
		/// Gets or sets the display element associated with this control.
		/// </summary>
		/// <exception cref="T:System.ArgumentException"><paramref name="value"/> is null or not a <see cref="UIPanel"/>.</exception>
		[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public override UIControl UIControl
		{
			get
			{
				return base.UIControl;
			}
			set
			{
                // Setting a panel through this property goes through Panel, which disposes the
                // panel currently held.
                if (value == null || !(value is UIPanel))
					throw new ArgumentException("ElementCtrl must be UIPanel");
                Panel = (UIPanel) value;
			}
		}

        /// <summary>
        /// Gets a collection representing all child elements nested within the panel.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content), Browsable(false)]
        public UIElement.UIElementCollection Children
        {
            get
            {
                if (m_panel == null)
                    return null;
                return m_panel.Children;
            }
        }

        /// <summary>
        /// Gets or sets a the panel that defines the panel control.
        /// </summary>
        [Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public UIPanel Panel
        {
            get
            {
                return m_panel;
            }
            set
            {
                if (value == null)
                    throw new ArgumentException("Panel value can't be null.");
                // The previous panel is disposed, so children must be moved off it before it is
                // replaced, as PanelType does.
                if (m_panel != null)
                    m_panel.Dispose();
                m_panel = value;
                if (m_panel.NormalBackground.IsNULL)
                {
                    m_panel.BackColor = SystemColors.Window;
                    m_panel.m_baseAppearance.AppearanceStyle = AppearanceStyle.Default;
                }
                // The base field and m_panel must point to the same panel, or UIControl and Panel
                // would disagree.
                m_elementCtrl = m_panel;
                // The container is set before Rearrange so the layout runs against this control.
                m_panel.SetContainer(this, null);
                m_panel.Rearrange();
            }
        }

		internal static UIPanel CreatePanel(PanelType type)
		{
			switch (type)
			{	
				case PanelType.StackPanel:
					return new UIStackPanel();
				
				case PanelType.WrapPanel:
					return new UIWrapPanel();

				case PanelType.UniformGrid:
					return new UIUniformGrid();

				case PanelType.Grid:
					return new UIGridPanel();
				
				// Unknown types and the plain panel type get a frame-coloured background, unlike
				// the window colour used by the constructors.
				default:
					UIPanel result = new UIPanel();
					result.BackColor = SystemColors.WindowFrame;
					result.m_baseAppearance.AppearanceStyle = AppearanceStyle.Default;
					return result;
			}
		}

		/// <summary>
		/// Gets or sets basic panel type.
		/// </summary>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content), Browsable(false)]
		public PanelType PanelType
		{
			get
			{
				return m_panelType;
			}
			set
			{
				if (m_panelType != value)
				{
					UIPanel panel = null;
					m_panelType = value;
					switch (m_panelType)
					{
						case PanelType.StackPanel:
							// Each new panel is built from the current one, which has to be a
							// UIScrollView for the cast to succeed.
							panel = new UIStackPanel((UIScrollView)m_panel);
							break;
						
						case PanelType.WrapPanel:
							panel = new UIWrapPanel((UIScrollView)m_panel);
							break;

						case PanelType.UniformGrid:
							panel = new UIUniformGrid((UIScrollView)m_panel);
							break;

						case PanelType.Grid:
							panel = new UIGridPanel((UIScrollView)m_panel);
							break;

						default:
							panel = new UIPanel((UIScrollView)m_panel);
							break;
					
					}
					
					// Children move before the swap, because assigning Panel disposes the old
					// panel.
					panel.MoveElements(m_panel);
					Panel = panel;
				}
			}
		}

		/// <summary>
		/// Specifies the physical friction that influences the speed of scrolling.
		/// </summary>
		/// <value>Friction coefficient slowers scrolling if higher value is set.</value>
		[Description("Specifies the physical friction that influences the speed of scrolling.")]
		[Category("Scrollbars")]
		public int TouchScrollFriction
		{
			get
			{
				return this.m_panel.TouchScrollFriction;
			}
			set
			{
				this.m_panel.TouchScrollFriction = value;
			}
		}

		/// <summary>
		/// Parametric value for touch scroll.
		/// </summary>
		/// <value>Touch sensitivity factor.</value>
		[Description("Parametric value for touch scroll.")]
		[Category("Scrollbars")]
		public int TouchScrollSensitivity
		{
			get
			{
				return this.m_panel.TouchScrollSensitivity;
			}
			set
			{
				this.m_panel.TouchScrollSensitivity = value;
			}
		}

		/// <summary>
		/// Specifies the bounce mode on document edges.
		/// </summary>
		/// <value>
		/// Bounce effect configuration.	
		/// </value>		
		[Description("Specifies the bounce mode on document edges.")]
		[Category("Scrollbars")]
		public BounceMode BounceMode
		{
			get
			{
				return this.m_panel.BounceMode;
			}
			set
			{
				this.m_panel.BounceMode = value;
			}
		}

        /// <summary>
        /// Gets or sets value indicating whether the scroll bar is visible and disappearing when not in use.
        /// </summary>
        [Category("Scrollbars")]
        public bool AutoHideScrollers
        {
            get
            {
                return m_panel.AutoHideScrollers;
            }
            set
            {
                m_panel.AutoHideScrollers = value;
            }
        }

        /// <summary>
        /// Configures how scroll bars are displayed on Panel control.
        /// </summary>
        [Category("Scrollbars")]
        public ScrollBars ScrollBarsVisibility
        {
            get
            {
                return m_panel.ScrollBarsVisibility;
            }
            set
            {
                m_panel.ScrollBarsVisibility = value;
            }
        }

        /// <summary>
        /// Gets or sets the size of horizontal scroll bar.
        /// </summary>
        [Category("Scrollbars")]
        public int HorizontalScrollBarSize
        {
            get
            {
                return m_panel.HorizontalScrollBarSize;
            }
            set
            {
                m_panel.HorizontalScrollBarSize = value;
            }
        }

        /// <summary>
        /// Gets or sets the size of vertical scroll bar.
        /// </summary>
        [Category("Scrollbars")]
        public int VerticalScrollBarSize
        {
            get
            {
                return m_panel.VerticalScrollBarSize;
            }
            set
            {
                m_panel.VerticalScrollBarSize = value;
            }
        }

        /// <summary>
        /// Gets or sets the smallest size of content area.
        /// </summary>
        /// <value>Size of minimum document.</value>
        [Category("Layout"), Description("Get or set the smallest size of content area.")]
        public Size DocumentMinSize
        {
            get
            {
                return m_panel.DocumentMinSize;
            }
            set
            {
                m_panel.DocumentMinSize = value;
            }
        }
    }
}
