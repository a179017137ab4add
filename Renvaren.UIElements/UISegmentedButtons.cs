using System;
using System.Drawing;
using System.Windows.Forms;
using System.ComponentModel;
using Renvaren.UIElements.Themes;
using Renvaren.Controls;

namespace Renvaren.UIElements
{
	/// <summary>
	/// UISegmentedButtons.
	/// </summary>
	public class UISegmentedButtons : UIBaseButtonBar
	{
		#region Public methods
		#region Constructors
		public UISegmentedButtons()
		{
			SetFlags(ElementInternalFlags.ClipRoundedBounds | ElementInternalFlags.DoNotOptimizePadding, true);
		}
		#endregion
		#endregion
		
		#region Public properties
		#region ButtonMode
		ButtonMode m_buttonMode = ButtonMode.SegmentedRadioButton;
		
		public ButtonMode ButtonMode
		{
			get
			{
				return m_buttonMode;
			}
			set
			{
				// Leaving checkbox mode clears every check, so radio mode never starts with
				// several items checked.
				if (m_buttonMode != value)
				{
					m_buttonMode = value;
					if (value != ButtonMode.SegmentedCheckBox)
					{
						foreach (UIBarItem item in Items)
						{
							item.Check = false;
						}
					}
				}
			}
		}
		#endregion
		#endregion
		#region Internal methods
		#region OnItemChecked (in mouse down/up)
		/// <summary>
		/// Mouse down sets a provisional check. Mouse up commits it and raises ItemCheckChanged. If
		/// the up event is cancelled because the pointer left the item, the state saved at mouse
		/// down is restored.
		/// </summary>
		internal override void OnItemChecked(UIMouseEventArgs e, UIBarItem button, bool bMouseDown)
		{
			if (e.UpEventCanceled) // mouse outside - repair old state (bOldCheck)
			{
				if (m_buttonMode == ButtonMode.SegmentedRadioButton)
				{
					foreach (UIBarItem item in Items)
					{
						// Radio mode restores the item that was checked before the press, or
						// leaves all unchecked if none was.
						item.Check = (item == m_oldCheckedItem);
					}
				}
				else
				{
					button.Check = bOldCheck;
					return;
				}
			}
			else
			{
				if (bMouseDown)
				{
					if (m_buttonMode == ButtonMode.SegmentedRadioButton)
					{
						// Remember and uncheck the single previously checked item so that only the
						// pressed item appears checked while the button is held.
						m_oldCheckedItem = null;
						foreach (UIBarItem item in Items)
						{
							if (item.Check)
							{
								m_oldCheckedItem = item;
								item.Check = false;
								break;
							}
						}
					}
					else
						bOldCheck = button.Check;
					
					// The pressed button is shown checked while held, in every mode.
					button.Check = true;
					
					return;
				}
				else
				{
					if (m_buttonMode == ButtonMode.SegmentedRadioButton)
					{
						foreach (UIBarItem item in Items)
						{
							bool bOldCheck = item == m_oldCheckedItem;
							// Exactly one item ends up checked. An event is raised for each item
							// whose state differs from its state before the press.
							item.Check = (item == button);
							if (bOldCheck != item.Check) OnItemCheckChanged(new UIBarItemEventArgs(item));
						}
					}
					else
					{
						bool check = bOldCheck;
						// Mouse down already set Check to true, so the toggle is based on the
						// state saved before the press. Example: checked before, true at mouse
						// down, false after mouse up.
						if (m_buttonMode == ButtonMode.SegmentedCheckBox)	button.Check = !bOldCheck;
						else base.OnItemChecked(e, button, bMouseDown);
						if (check != button.Check) OnItemCheckChanged(new UIBarItemEventArgs(button));
					}
				}
			}
		}
		#endregion
		#region OnItemCheckChanged
		public event UIBarItemEventHandler ItemCheckChanged;

		protected virtual void OnItemCheckChanged(UIBarItemEventArgs e)
		{
			if (ItemCheckChanged != null) ItemCheckChanged(this, e);
		}
		#endregion
		#region SetDefaultAppearance
		internal override void SetDefaultAppearance(UIElementAppearance p, UIStyle style)
		{
			UIThemeStyle theme = style.Colors;
			p.SetControlApparence(theme, 1, true);

			// Item template styling: text is centred, and the Pressed state gets its own text
			// colour and brush.
			style = style.AddElementStyle("ItemTemplate");
            if(style != null)
            {
                UIElementAppearance f = style.UIBaseAppearance;
                style.m_textAlignment = Renvaren.Drawing.Alignment.MiddleCenter;
                f.SetForeColor(ElementState.Disabled, theme.DisabledText);
                f.SetForeColor(ElementState.Pressed, theme.PressedText);
                if (theme.Style == AppearanceStyle.ColorizedGradient)
                {
                    Renvaren.Drawing.GradientColor orig = p.Background.Gradient;
                    // Colourised-gradient themes show Pressed as the normal gradient reversed, end
                    // colour to start colour, with a transparent border.
                    Renvaren.Drawing.GradientColor p1 = new Renvaren.Drawing.GradientColor(orig.EndColor, orig.StartColor, Renvaren.Drawing.FillDirection.BackwardDiagonal);

                    f.SetBrush(ElementState.Pressed, p1, Color.Transparent, -1);
                }
                else
                {
                    f.SetBrush(ElementState.Pressed, theme.PressedBkgnd, theme.PressedBorder, -1);
                }
            }
		}
		#endregion
		#endregion
		#region Private fields
		UIBarItem m_oldCheckedItem;
		#endregion

	}

    /// <summary>
    /// Contains information about the <see cref="UIListView.SelectedIndexChanging"/> event.
    /// </summary>
    public class SelectedIndexChangingEventArgs : CancelEventArgs
    {
        ChangeAction m_action;
        int m_newIndex, m_oldIndex;

        /// <summary>
        /// Initializes a new instance of the <see cref="SelectedIndexChangingEventArgs"/> class with the specified action and values to indicate the old and new indexes.
        /// </summary>
        /// <param name="newIndex">The proposed selected index value.</param>
        /// <param name="oldIndex">The currently selected index value.</param>
        /// <param name="action">Indicates whether the action was <b>Add</b>, <b>Remove</b> or <b>Set</b>.</param>
        public SelectedIndexChangingEventArgs(int newIndex, int oldIndex, ChangeAction action)
        {
            m_newIndex = newIndex;
            m_oldIndex = oldIndex;
            m_action = action;
        }

        /// <summary>
        /// Gets the proposed selected index.
        /// </summary>
        public int NewIndex { get { return m_newIndex; } }
        /// <summary>
        /// Gets a value indicating whether the action was <b>Add</b>, <b>Remove</b> or <b>Set</b>.
        /// </summary>
        public ChangeAction ChangeAction { get { return m_action; } }
        /// <summary>
        /// Gets the currently selected index.
        /// </summary>
        public int OldIndex { get { return m_oldIndex; } }
    }

    /// <summary>
    /// Contains information about the <see cref="UIListView.SelectedIndexChanged"/> event.
    /// </summary>
    public class SelectedIndexChangedEventArgs : EventArgs
    {
        ChangeAction m_action;
        int m_newIndex, m_oldIndex;

        /// <summary>
        /// Initializes a new instance of the <see cref="SelectedIndexChangedEventArgs"/> class with the specified action and values to indicate the old and new indexes.
        /// </summary>
        /// <param name="newIndex">The new selected index value.</param>
        /// <param name="oldIndex">The old selected index value.</param>
        /// <param name="action">Indicates whether the action was <b>Add</b>, <b>Remove</b> or <b>Set</b>.</param>
        public SelectedIndexChangedEventArgs(int newIndex, int oldIndex, ChangeAction action)
        {
            m_newIndex = newIndex;
            m_oldIndex = oldIndex;
            m_action = action;
        }

        /// <summary>
        /// Gets the new selected index.
        /// </summary>
        public int NewIndex { get { return m_newIndex; } }
        /// <summary>
        /// Gets a value indicating whether the action was <b>Add</b>, <b>Remove</b> or <b>Set</b>.
        /// </summary>
        public ChangeAction ChangeAction { get { return m_action; } }
        /// <summary>
        /// Gets the old selected index.
        /// </summary>
        public int OldIndex { get { return m_oldIndex; } }
    }

	
	[TypeConverter(typeof(ExpandableObjectConverter))]
	class UIStateIcons: IDisposable
	{
		#region Public properties
		#region ImageAlignment
		public Renvaren.Drawing.Alignment ImageAlignment = Renvaren.Drawing.Alignment.MiddleCenter;
		#endregion
		#region ImageList
		public ImageListEx ImageList;
		#endregion

		#endregion
    
		#region Public methods
		public UIStateIcons()
		{
			// One slot per ElementState, indexed by its integer value, so a state must be 0 to 3.
			// A null slot means no icon is set for that state.
			m_stateImages = new UIIcon[4]{null, null, null, null};
		}

		#region IDisposable Members

		public void Dispose()
		{
			if (m_imageAttributes!=null)
			{
				m_imageAttributes.Dispose();
				m_imageAttributes = null;
			}
		}

		#endregion
		
		#region GetImageIndex
		public int GetImageIndex(ElementState state)
		{
			// A state with no icon reports image index 0.
			if (m_stateImages[(int)state] == null) return 0;
			return m_stateImages[(int)state].ImageIndex;
		}
		#endregion
		#region GetIcon
		public UIIcon  GetIcon(ElementState state)
		{
			return m_stateImages[(int)state];
		}
		#endregion
		#region GetStateImage
		public Image GetStateImage(ElementState state)
		{
			if (m_stateImages[(int)state] != null) return m_stateImages[(int)state].Image;
			return null;
		}
		#endregion
		#region GetImageToDraw
		/// <summary>
		/// Fallback order: the state's own image, then its ImageList index, then the Normal state's
		/// image. A negative index means the Normal icon's index is used.
		/// </summary>
		public Image GetImageToDraw(ElementState state)
		{
			Image image = null;
			int imageIndex = 0;

			UIIcon icon = GetIcon(state);
			if (icon!=null)
			{
				image = icon.Image;
				imageIndex = icon.ImageIndex;
			}

			if (image!=null)
				return image;

			if (ImageList!=null)
			{
				if (imageIndex<0)
					imageIndex = m_stateImages[(int) ElementState.Normal]!=null ? m_stateImages[(int) ElementState.Normal].ImageIndex: 0;

				// An index outside the ImageList falls through to the Normal image rather than
				// throwing.
				if (imageIndex>=0 && imageIndex<ImageList.Images.Count)
					image = ImageList.Images[imageIndex];

				if (image!=null)
					return image;
			}

			return GetStateImage(ElementState.Normal);
		}
		#endregion
		#region GetValidStateIcon
		public UIIcon GetValidStateIcon (ElementState state, EventHandler propertyChangedEvent)
		{
			if (m_stateImages[(int)state] == null) 
			{
				// A new Normal icon defaults to index 0 and other states to -1, so other states
				// follow the Normal index until they get their own.
				m_stateImages[(int)state] = new UIIcon(null, state== ElementState.Normal ?0 : -1);
				m_stateImages[(int)state].PropertyChanged+=propertyChangedEvent;
			}
			return m_stateImages[(int)state];
		}
		#endregion
		#region ShouldSerializeImage
		public bool ShouldSerializeImage(ElementState state)
		{
			return (m_stateImages[(int)state] != null);			
		}
		#endregion
		#region ResetImage
		public void ResetImage(ElementState state)
		{
			if (m_stateImages[(int)state] != null) m_stateImages[(int)state].Image=null;
		}
		#endregion
		#region ResetIcon
		public void ResetIcon (ElementState state, EventHandler propertyChangedEvent)
		{
			if (m_stateImages[(int)state] != null)
			{
				// Unhook the handler added in GetValidStateIcon so the dropped icon no longer
				// raises it.
				m_stateImages[(int)state].PropertyChanged-=propertyChangedEvent;
				m_stateImages[(int)state]=null;
			}
		}
		#endregion
		#endregion
		
		#region Public properties
		#region ImageTransparentColor
		private Color m_imageTransparentColor = Color.Transparent;

		public Color ImageTransparentColor
		{
			get
			{
				return m_imageTransparentColor;
			}
			set
			{
				if (value != m_imageTransparentColor)
				{
					// An empty colour is stored as Transparent.
					value = value.IsEmpty ? Color.Transparent : value;
					m_imageTransparentColor = value;
					if (m_imageAttributes == null) m_imageAttributes = new System.Drawing.Imaging.ImageAttributes();
					// Using the same low and high key makes exactly that one colour transparent
					// when the image is drawn.
					m_imageAttributes.SetColorKey(value, value);
				}
			}
		}
		#endregion
		#region TextImageRelation
		public TextImageRelation TextImageRelation = TextImageRelation.ImageBeforeText;

		#endregion
		#region DrawImage
		/// <summary>
		/// Draws the part of the image at (X, Y) that lies inside both the area and the paint clip.
		/// X and Y become the offset into the source image. Example: X 10 with the area starting at
		/// 14 gives a source X of 4.
		/// </summary>
		public void DrawImage(UIPaintEventArgs e, Image image, Rectangle area, int X, int Y)
		{
    
			// draw only the image part inside the area and e.Clip
			Rectangle r = new Rectangle(X, Y, image.Width, image.Height);
			r.Intersect(area);	
			r.Intersect(e.Clip.Rectangle);

			X = r.X - X;
			Y = r.Y - Y;
        
			int width = r.Width;
			int height = r.Height;
        
			// Nothing is drawn when the image lies fully outside the area or the clip.
			if (width > 0 && height > 0)
				Renvaren.Drawing.GraphicsEx.DrawImageEx(e.Graphics, image, r, new Rectangle(X, Y, width, height), m_imageAttributes);
		}
		#endregion
		#endregion
		
		#region Private fields
		private System.Drawing.Imaging.ImageAttributes  m_imageAttributes;
		private UIIcon[] m_stateImages;
		#endregion	
	}

}
