using System;
using System.ComponentModel;
using System.Drawing;
using System.Runtime.InteropServices;
using System.Text;
using System.Windows.Forms;
using System.Security.Permissions;
using System.Diagnostics.CodeAnalysis;
using Renvaren.UIElements.Themes;
using Renvaren.Drawing;
using Renvaren.UIElements.Internals;

namespace Renvaren.UIElements
{
	[Designer(typeof(Renvaren.UIElements.Design.UITextBoxDesigner), typeof(System.ComponentModel.Design.IDesigner))]
	[DefaultEvent("TextChanged")]
	public class UITextBox : UIScrollView
	{
		#region Data and constructors

		private SizeF m_scaleFactor;

		// default text fields and properties
		private string m_defaultText;
		private UITextBoxDefaultTextVisibleMode m_defaultTextVisibleMode;
		private Color m_defaultTextColor;
		private Font m_defaultTextFont;
		private SolidBrush m_defaultTextColorBrush;

		//caret fields and properties
		private Timer m_caretTimer;
		private bool m_caretVisible;
		private bool m_showCaret;

		private SolidBrush m_caretBrush;
		private int m_caretWidth;

		//other fields and properties
		private char m_passwordChar;
		private bool m_readOnly;
		private int m_maxLength;
		private bool m_multiline;
		private bool m_wordWrap;
		private UITextBoxCharacterCasing m_characterCasing;
		private bool m_acceptsReturn;

		//selection fields and properties
		private int m_selStart;
		private int m_selLength;
		private bool m_hideSelection;
		private Color m_selectedBackColor;
		private Color m_selectedForeColor;
		private int m_selectionMouseClickTime;
		private bool m_selectionEnabled;
		private UITextBoxSelectionMode m_selectionMode;
		private int m_selectionDoubleClickDelay;

		//buttons fields and properties
		private UITextBoxButtonCollection m_buttons;
		private UIButton m_acceptButton;
		private int m_buttonSpace;
		private int m_buttonTextSpace;
		//buttons optimization fields
		private Point m_buttonsMargins;
		private static readonly Point InvalidMargin = new Point(-1,-1);
		private static StringFormat m_singleLineFormat = null;

		/// <summary>
		/// Initializes a new instance of the UITextBox class.
		/// </summary>
		public UITextBox()
		{
			m_layoutRules = LayoutBehaviorRules.MoveableAndSizeable;
			
			SetFlags(ElementInternalFlags.ClipRoundedBounds,
				ElementInternalFlags.TransparentMouse | ElementInternalFlags.AutoSizeMode |
				ElementInternalFlags.ClipRoundedBounds);
			BounceMode = BounceMode.None;

			m_scaleFactor = new SizeF(1, 1);
			m_buttonSpace = 5;
			m_buttonTextSpace = 5;
			Padding = new Thickness(5, 2, 5, 2);

			m_caretTimer = new Timer();
			m_caretTimer.Enabled = false;
			m_caretTimer.Interval = 500;
			m_caretTimer.Tick += new EventHandler(CaretTimerTick);
			m_caretVisible = false;
			m_showCaret = false;

			m_caretBrush = new SolidBrush(SystemColors.WindowText);
			m_caretWidth = 2;

			m_selStart = 0;
			m_selLength = 0;
			m_hideSelection = true;
			m_selectedBackColor = SystemColors.Highlight;
			m_selectedForeColor = SystemColors.HighlightText;
			m_selectionMouseClickTime = 0;
			m_selectionEnabled = false;
			m_selectionMode = UITextBoxSelectionMode.DoubleClick;
			m_selectionDoubleClickDelay = 500;

			m_defaultText = null;
			m_defaultTextVisibleMode = UITextBoxDefaultTextVisibleMode.UnlessFocused;
			m_defaultTextColor = SystemColors.GrayText;
			m_defaultTextFont = new Font(this.Font.Name, this.Font.Size, FontStyle.Italic);
			m_defaultTextColorBrush = new SolidBrush(m_defaultTextColor);

			m_passwordChar = '\0';
			m_readOnly = false;
			m_maxLength = 32767;
			m_multiline = false;
			m_wordWrap = true;
			m_characterCasing = UITextBoxCharacterCasing.Normal;
			m_acceptsReturn = true;
			
			m_buttons = new UITextBoxButtonCollection(this);
			m_buttons.Inserted += new UITextBoxButtonEventHandler(ButtonsChanged);
			m_buttons.Removed += new UITextBoxButtonEventHandler(ButtonsChanged);
			m_buttons.Cleared += new UITextBoxButtonEventHandler(ButtonsChanged);
			m_buttons.Invalidated += new UITextBoxButtonEventHandler(ButtonsInvalidated);
			m_buttons.Changed += new UITextBoxButtonEventHandler(ButtonsChanged);
			m_buttons.Click += new UITextBoxButtonEventHandler(ButtonsClick);
			m_acceptButton = null;
			//start optimization fields
			m_buttonsMargins = InvalidMargin;
			//end optimization fields
		}
		#endregion
	
		#region Public methods
		#region ctors, dtors
		/// <summary>overriden Parent dispose</summary>
		protected override void Dispose(bool disposing)
		{
			if (disposing)
			{
				if (m_caretBrush != null)
				{
					m_caretBrush.Dispose();
					m_caretBrush = null;
				}
				if (m_buttons != null)
				{
					m_buttons.Inserted -= new UITextBoxButtonEventHandler(ButtonsChanged);
					m_buttons.Removed -= new UITextBoxButtonEventHandler(ButtonsChanged);
					m_buttons.Cleared -= new UITextBoxButtonEventHandler(ButtonsChanged);
					m_buttons.Invalidated -= new UITextBoxButtonEventHandler(ButtonsInvalidated);
					m_buttons.Changed -= new UITextBoxButtonEventHandler(ButtonsChanged);
					m_buttons.Click -= new UITextBoxButtonEventHandler(ButtonsClick);
					// The buttons are copied to an array before disposing, so the collection is
					// not enumerated while it is being changed.
					UITextBoxButton[] btns = new UITextBoxButton[m_buttons.Count];
					m_buttons.CopyTo(btns, 0);
					foreach (UITextBoxButton btn in btns)
					{
						btn.Dispose();
					}
					m_buttons.Clear();					
				}
				if(m_defaultTextColorBrush != null)
				{
					m_defaultTextColorBrush.Dispose();
				}
			}
			// These are cleared outside the disposing branch, so later handlers see null.
			m_buttons = null;
			m_defaultTextColorBrush = null;
			base.Dispose (disposing);
		}
		#endregion
		#region Element
		/// <summary>overriden Parent's ScaleElement</summary>
		protected override void ScaleElement(SizeF factor, BoundsSpecified specified)
		{
			base.ScaleElement(factor, specified);

			// Scaled sizes are applied only when the factor differs from the last one, so repeated
			// calls with the same factor do not shrink or grow them again.
			if (m_scaleFactor != factor)
			{
				m_caretWidth = (int)(this.CaretWidth * factor.Width);

				m_buttonSpace = (int)(this.ButtonSpace * factor.Width);
				m_buttonTextSpace = (int)(this.ButtonTextSpace * factor.Width);
				m_buttons.Scale(factor);
			}
			m_scaleFactor = factor;
		}	

		#endregion
		#region AppearanceStyle
		internal override void SetAppearanceStyle(UIElementAppearance p, UIThemeStyle colors)
		{
			if (p.AppearanceStyle != AppearanceStyle.Default)
			{
				p.SetWindowApparence(colors, -1, true);
			}
		}

		internal override void SetDefaultAppearance(UIElementAppearance p, UIStyle style)
		{
			p.SetWindowApparence(style.Colors, 1, true);
			if (style.Colors.RoundCornerRadius >= 0)
			{
				m_roundedCornerRadius = (short)style.Colors.RoundCornerRadius;
			}
			this.TextAlignment = Renvaren.Drawing.Alignment.MiddleLeft;
		}
		#endregion
		#region LayoutManagers
		#endregion
		#endregion
		#region Public properties

		#region Size control
		/// <summary>
		/// Gets the default size for this element.
		/// </summary>
		/// <value>The size of the default.</value>
		[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		protected internal override Size DefaultSize
		{
			get
			{
				return new Size(100, 20);
			}
		}
		#endregion

		#region Behavior
		/// <summary>
		/// Gets or sets a value indicating whether AcceptsReturn.
		/// Indicates whether the text in the edit control should include newline characters when the enter key is pressed.
		/// </summary>
		/// <value>true if [accepts return]; otherwise, false.</value>
		[Category("Behavior"), DefaultValue(true), Description("Indicates if return characters are accepted as input for multiline edit controls.")]
		public bool AcceptsReturn
		{
			get
			{
				return m_acceptsReturn;
			}
			set
			{
				if (m_acceptsReturn != value)
				{
					m_acceptsReturn = value;
				}
			}
		}

		/// <summary>
		/// Gets or sets the SelectionStart.
		/// Indicates the starting position of text selected in the text box.
		/// </summary>
		/// <value>The selection start.</value>
		[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public int SelectionStart
		{
			get
			{
				return m_selStart;
			}
			set
			{
				if (m_selStart != value)
				{
					this.Select(value, 0);
				}
			}
		}

		/// <summary>
		/// Gets or sets the SelectionLength.
		/// Determines the number of characters selected in the text box.
		/// </summary>
		/// <value>The length of the selection.</value>
		[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public int SelectionLength
		{
			get
			{
				return m_selLength;
			}
			set
			{
				if (m_selLength != value)
				{
					this.Select(this.SelectionStart, value);
				}
			}
		}


		/// <summary>
		/// Gets or sets the SelectedText.
		/// Indicates or determines which portion of the text displayed in a text box control is selected.
		/// </summary>
		/// <value>The selected text.</value>
		[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public string SelectedText
		{
			get
			{
				string str;
				int selLength = Math.Abs(this.SelectionLength);
				if (selLength > 0)
				{
					int min = this.SelectionStart + (this.SelectionLength < 0 ? this.SelectionLength : 0);
					str = this.Text.Substring(min, selLength);
				}
				else
				{
					str = string.Empty;
				}
				return str;
			}

			set
			{
				this.Paste(value, true);
			}
		}


		/// <summary>
		/// Gets or sets the HideSelection.
		/// Determines if the selected text will be hidden when the textbox loses focus.
		/// </summary>
		/// <value><c>true</c> if [hide selection]; otherwise, <c>false</c>.</value>
		[Category("Behavior"), DefaultValue(true), Description("Indicates that the selection should be hidden when the edit control loses focus.")]
		public bool HideSelection
		{
			get
			{
				return m_hideSelection;
			}
			set
			{
				if (m_hideSelection != value)
				{
					m_hideSelection = value;
					this.Invalidate();
				}
			}
		}

		/// <summary>
		/// Gets or sets the SelectedBackColor.
		/// Indicates the background color of the selected text.
		/// </summary>
		/// <value>The color of the selected back.</value>
		[Category("Appearance"), Description("The background color used to display selected text in the control."), DefaultValue(typeof(Color), "Highlight")]
		public Color SelectedBackColor
		{
			get
			{
				return m_selectedBackColor;
			}
			set
			{
				if (m_selectedBackColor != value)
				{
					if (value.IsEmpty)
					{
						value = SystemColors.Highlight;
					}
					m_selectedBackColor = value;
					this.Invalidate();
				}
			}
		}

		/// <summary>
		/// Gets or sets the SelectedForeColor.
		/// Indicates the foreground color of the selected text.
		/// </summary>
		/// <value>The color of the selected fore.</value>
		[Category("Appearance"), Description("The foreground color used to display selected text in the control."), DefaultValue(typeof(Color), "HighlightText")]
		public Color SelectedForeColor
		{
			get
			{
				return m_selectedForeColor;
			}
			set
			{
				if (m_selectedForeColor != value)
				{
					if (value.IsEmpty)
					{
						value = SystemColors.HighlightText;
					}
					m_selectedForeColor = value;
					this.Invalidate();
				}
			}
		}


		/// <summary>
		/// Gets or sets the DefaultText.
		/// Indicates the text displayed in a text box control when the Text property is empty.
		/// </summary>
		/// <value>The default text.</value>
		[Category("Appearance"), Description("The default text contained in the control when the Text is empty."), DefaultValue("")]
		public virtual string DefaultText
		{
			get
			{
				return m_defaultText ?? string.Empty;
			}
			set
			{
				if (m_defaultText != value)
				{
					// Line breaks are removed because the placeholder is always drawn on one line.
					// An empty value is stored as null.
					value = string.IsNullOrEmpty(value) ? null : value.Replace("\r", "").Replace("\n", "");
					m_defaultText = value;
					this.Invalidate();
				}
			}
		}

		/// <summary>
		/// Gets or sets the DefaultTextVisibleMode.
		/// Determines whether the default text is visible or hidden.
		/// </summary>
		/// <value>The default texts visible mode.</value>
		[Category("Appearance"), Description("Determines whether the default text is visible or hidden.")]
		public UITextBoxDefaultTextVisibleMode DefaultTextVisibleMode
		{
			get
			{
				return m_defaultTextVisibleMode;
			}
			set
			{
				if (m_defaultTextVisibleMode != value)
				{
					m_defaultTextVisibleMode = value;
					this.Invalidate();
				}
			}
		}

		/// <summary>
		/// Determines whether [should serialize default text visible mode].
		/// </summary>
		/// <returns>
		/// 	<c>true</c> if [should serialize default text visible mode]; otherwise, <c>false</c>.
		/// </returns>
		protected virtual bool ShouldSerializeDefaultTextVisibleMode()
		{
			return this.DefaultTextVisibleMode != UITextBoxDefaultTextVisibleMode.UnlessFocused;
		}
		/// <summary>
		/// Resets the default text visible mode.
		/// </summary>
		public virtual void ResetDefaultTextVisibleMode()
		{
			this.DefaultTextVisibleMode = UITextBoxDefaultTextVisibleMode.UnlessFocused;
		}

		/// <summary>
		/// Gets or sets the DefaultTextColor.
		/// Indicates the color of the default text.
		/// </summary>
		/// <value>The color of the default text.</value>
		[Category("Appearance"), Description("The color used to display default text in the control."), DefaultValue(typeof(Color), "GrayText")]
		public Color DefaultTextColor
		{
			get
			{
				return m_defaultTextColor;
			}
			set
			{
				if (m_defaultTextColor != value)
				{
					if (value.IsEmpty)
					{
						value = SystemColors.GrayText;
					}
					m_defaultTextColor = value;
					if (m_defaultTextColorBrush != null)
					{
						m_defaultTextColorBrush.Color = value;
					}
					else
					{
						m_defaultTextColorBrush = new SolidBrush(value);
					}
					this.Invalidate();
				}
			}
		}
		

		/// <summary>
		/// Gets or sets the DefaultTextFont.
		/// Indicates the font of the default text.
		/// </summary>
		/// <value>The default text font.</value>
		[Category("Appearance"), Description("The font used to display default text in the control."), DefaultValue(typeof(Font), "Microsoft Sans Serif, 8.25pt, style=Italic")]
		public Font DefaultTextFont
		{
			get
			{
				return m_defaultTextFont;
			}
			set
			{
				if (!object.ReferenceEquals(m_defaultTextFont, value))
				{
					if (value == null)
					{
						value = new Font(this.Font.Name, this.Font.Size, FontStyle.Italic);
					}
					m_defaultTextFont = value;
					this.Invalidate();
				}
			}
		}
		#endregion

		#region Appearance
		/// <summary>
		/// Gets or sets the CaretWidth.
		/// Indicates the width of the caret.
		/// </summary>
		/// <value>The width of the caret.</value>
		[Category("Appearance")]
		[DefaultValue(2), Description("The width, in pixels, of the caret in the edit control.")]
		public int CaretWidth
		{
			get
			{
				return m_caretWidth;
			}
			set
			{
				m_caretWidth = value;
			}
		}
		
		/// <summary>
		/// Gets or sets the CaretColor.
		/// Indicates the color of the caret.
		/// </summary>
		/// <value>The color of the caret.</value>
		[Category("Appearance"), DefaultValue(typeof(Color), "WindowText"), Description("The color of the caret in the edit control.")]
		public Color CaretColor
		{
			get
			{
				if (m_caretBrush == null)
				{
					return SystemColors.WindowText;
				}
				return m_caretBrush.Color;
			}
			set
			{
				if ((m_caretBrush != null) && (m_caretBrush.Color != value))
				{
					m_caretBrush.Color = value;
				}
			}
		}

		
		/// <summary>
		/// Gets or sets the Multiline.
		/// Indicates whether all input forms should be single or multiline.
		/// </summary>
		/// <value><c>true</c> if multiline; otherwise, <c>false</c>.</value>
		[Category("Behavior"), DefaultValue(false), Description("Controls whether the text of the edit control can span more than one line.")]
		public bool Multiline
		{
			get
			{
				return m_multiline;
			}
			set
			{
				if (m_multiline != value)
				{
					m_multiline = value;
					// Dropping the cache lets the password mask be rebuilt with or without line
					// breaks.
					m_displayText = null;
					this.UpdateDocumentSize(this.DisplayText);
					this.Invalidate();
				}
			}
		}

		/// <summary>
		/// Gets or sets the WordWrap.
		/// Indicates whether text is wrapped to the next line when it reaches the right-side
		/// of the control. Should be used only with multiline controls.
		/// </summary>
		/// <value><c>true</c> if [word wrap]; otherwise, <c>false</c>.</value>
		[Category("Behavior"), DefaultValue(true), Description("Indicates if lines are automatically word-wrapped for multiline edit controls.")]
		public bool WordWrap
		{
			get
			{
				return m_wordWrap;
			}
			set
			{
				if (m_wordWrap != value)
				{
					m_wordWrap = value;
					UpdateDocumentSize(this.DisplayText);
					ScrollToCaret();
					this.Invalidate();
				}
			}
		}


		/// <summary>
		/// Gets or sets the ReadOnly.
		/// Determines if control can be edited.
		/// </summary>
		/// <value><c>true</c> if [read only]; otherwise, <c>false</c>.</value>
		[Category("Behavior"), DefaultValue(false), Description("Controls whether the text in the edit control can be changed or not.")]
		public bool ReadOnly
		{
			get
			{
				return m_readOnly;
			}
			set
			{
				if (m_readOnly != value)
				{
					m_readOnly = value;
				}
			}
		}

		/// <summary>
		/// Gets or sets the MaxLength.
		/// Indicates the maximum number of characters that can be entered in the edit control.
		/// </summary>
		/// <value>Length of the max.</value>
		[Category("Behavior"), DefaultValue(32767), Description("Specifies the maximum number of characters that can be entered into the edit control.")]
		public int MaxLength
		{
			get
			{
				return m_maxLength;
			}
			set
			{
				if (m_maxLength != value)
				{
					m_maxLength = value;
				}
			}
		}


		/// <summary>
		/// Gets or sets the CharacterCasing.
		/// Indicates whether the control should convert characters as they are typed to lowercase, 
		/// to uppercase, or should make no change.
		/// </summary>
		/// <value>The character casing.</value>
		[Category("Behavior"), Description("Indicates if all characters should be left alone, converted to uppercase or lowercase, or restricted to numeric.")]
		public UITextBoxCharacterCasing CharacterCasing
		{
			get
			{
				return m_characterCasing;
			}
			set
			{
				if (m_characterCasing != value)
				{
					m_characterCasing = value;
					// The current text is filtered again under the new rule. In Numeric mode, text
					// with any non-digit is left as is, because a null result leaves base.Text
					// unchanged.
					Text = ApplyCharacterCasing(Text);
				}
			}
		}
		/// <summary>
		/// Determines whether [should serialize character casing].
		/// </summary>
		/// <returns>
		/// 	<c>true</c> if [should serialize character casing]; otherwise, <c>false</c>.
		/// </returns>
		protected virtual bool ShouldSerializeCharacterCasing()
		{
			return CharacterCasing != UITextBoxCharacterCasing.Normal;
		}
		/// <summary>
		/// Resets the character casing.
		/// </summary>
		protected virtual void ResetCharacterCasing()
		{
			CharacterCasing = UITextBoxCharacterCasing.Normal;
		}
		#endregion

		#region PasswordProtection
		/// <summary>
		/// Gets or sets the PasswordChar.
		/// Indicates the password character of the edit control.
		/// </summary>
		/// <value>The password char.</value>
		[Category("Behavior"), DefaultValue('\0'), Description("Indicates the character to display for password input.")]
		public char PasswordChar
		{
			get
			{
				return m_passwordChar;
			}
			set
			{
				if (m_passwordChar != value)
				{
					m_passwordChar = value;
					m_displayText = null;
					this.Invalidate();
				}
			}
		}
		#endregion

		#region Controls
		/// <summary>
		/// Indicates the rectangle in which the client draws.
		/// </summary>
		/// <value>The client rectangle.</value>
		protected virtual Rectangle ClientRectangle
		{
			get
			{
				return base.ContentRectangle;
			}
		}

		/// <summary>
		/// Gets the element area.
		/// Returns empty rectangle for hidden elements.
		/// </summary>
		/// <param name="element">The element.</param>
		/// <returns></returns>
		protected internal override Rectangle GetElementArea(UIElement element)
		{			
			Size size = this.ClientRectangle.Size;
			return new Rectangle(0, 0, size.Width, size.Height);
		}

		/// <summary>
		/// Indicates the rectangle in which text is displayed.
		/// </summary>
		/// <value>The content rectangle.</value>
		public override Rectangle ContentRectangle
		{
			get
			{
				Rectangle clientRectangle = ClientRectangle;
				// InvalidMargin marks the cached button margins as stale. Any change to buttons,
				// spacing or size resets it, and the next read recomputes it.
				if (m_buttonsMargins == InvalidMargin)
				{
					ComputeButtonsLayout();
				}
                clientRectangle.X += m_buttonsMargins.X;
				clientRectangle.Width -= m_buttonsMargins.X + m_buttonsMargins.Y;
				if (clientRectangle.Width < 0)
				{
					clientRectangle.Width = 0;
				}
				return clientRectangle;
			}
		}

		/// <summary>
		/// Indicates the rectangle in which text is displayed in case of KineticScroller.
		/// </summary>
		/// <returns></returns>
		public override Rectangle GetScrollerRectangle(Orientation scroller)
		{
			return this.ContentRectangle;
		}


		/// <summary>
		/// The collection of UIButons that are shown in edit control.
		/// </summary>
		[Category("Behavior"), Description("The collection of UIButons that are shown in edit control."), DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		public UITextBoxButtonCollection Buttons
		{
			get
			{
				return m_buttons;
			}
		}

		/// <summary>
		/// Gets or sets the ButtonSpace.
		/// Indicates the space between buttons.
		/// </summary>
		/// <value>The space of the button.</value>
		[Category("Behavior")]
		[DefaultValue(5), Description("The space between buttons.")]
		public int ButtonSpace
		{
			get
			{
				return m_buttonSpace;
			}
			set
			{
				if (m_buttonSpace != value)
				{
					if (value < 0)
					{
						value = 0;
					}
					m_buttonSpace = value;
					m_buttonsMargins = InvalidMargin;
					UpdateDocumentSize(this.DisplayText);
					SetBackgroundDirty();
				}
			}
		}

		/// <summary>
		/// Gets or sets the ButtonTextSpace.
		/// Indicates the space between buttons and text.
		/// </summary>
		/// <value>The space of the button text.</value>
		[Category("Behavior")]
		[DefaultValue(5), Description("The space between buttons and text.")]
		public int ButtonTextSpace
		{
			get
			{
				return m_buttonTextSpace;
			}
			set
			{
				if (m_buttonTextSpace != value)
				{
					if (value < 0)
					{
						value = 0;
					}
					m_buttonTextSpace = value;
					m_buttonsMargins = InvalidMargin;
					UpdateDocumentSize(this.DisplayText);
					SetBackgroundDirty();
				}
			}
		}


		/// <summary>
		/// Gets or sets the AcceptButton.
		/// Indicates the button to be clicked when ENTER key is pressed.
		/// </summary>
		/// <value>The accept button.</value>
		[Category("Behavior"), Description("The accept button of the edit control.If this is set, the button is 'clicked' whenever the user presses the 'ENTER' key.")]
		public UIButton AcceptButton
		{
			get
			{
				return m_acceptButton;
			}
			set
			{
				if (!object.ReferenceEquals(m_acceptButton, value))
				{
					m_acceptButton = value;
				}
			}
		}
		/// <summary>
		/// Determines whether [should serialize accept button].
		/// </summary>
		/// <returns>
		/// 	<c>true</c> if [should serialize accept button]; otherwise, <c>false</c>.
		/// </returns>
		protected virtual bool ShouldSerializeAcceptButton()
		{
			return this.AcceptButton != null;
		}
		/// <summary>
		/// Resets the accept button.
		/// </summary>
		public virtual void ResetAcceptButton()
		{
			this.AcceptButton = null;
		}
		#endregion

		#region Data


		/// <summary>
		/// Gets or sets the Text.
		/// Indicates the text of this UI element.
		/// </summary>
		/// <value>The text.</value>
		[Browsable(true), DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
		public override string Text
        {
			get
			{
				return base.Text ?? string.Empty;
			}
			set
			{
                if (base.Text != value)
                {
					m_displayText = null;
					if (string.IsNullOrEmpty(value))
					{
						EnsureSelection(string.Empty, SelectionStart, SelectionLength);
						base.Text = null;
					}
					else
					{
						// Applying casing to the whole value can turn it into null in Numeric
						// mode. Base.Text is then left unchanged, but the cached display text is
						// still reset.
						value = ApplyCharacterCasing(value);
						if (!string.IsNullOrEmpty(value))
						{
							// A single-line box never stores line breaks, even from code or a
							// paste.
							if (!Multiline)
							{
								value = value.Replace("\r", "").Replace("\n", "");
							}

							// The selection is adjusted against the new text before base.Text
							// changes, so the caret never points past the end.
							EnsureSelection(value, SelectionStart, SelectionLength);
							base.Text = value;
						}
					}
					
					UpdateDocumentSize(this.DisplayText);
					Invalidate();
				}
			}
		}

		/// <summary>
		/// Gets the DisplayText.
		/// Indicates the text which is displayed in this UI element.
		/// </summary>
		/// <value>The display text.</value>
		[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public virtual string DisplayText
		{
			get
			{
				if (m_displayText == null)
				{
					char passChar = this.PasswordChar;
					// In multiline password mode the line breaks are kept, so the masked text
					// wraps on the same lines as the real text.
					if (this.Multiline && passChar != '\0')
					{
						StringBuilder sb = new StringBuilder();
						char cur;
						foreach (char c in this.Text)
						{
							cur = c;
							if(cur == '\n' || cur == '\r')
							{
								sb.Append(cur);
							}else
							{
								sb.Append(passChar);
							}
						}
						m_displayText = sb.ToString();
					}
					else
					{
						// Result is cached until Text, PasswordChar or Multiline reset
						// m_displayText to null.
						m_displayText = passChar == '\0' ? Text : new string(passChar, Text.Length);
					}
				}
				return m_displayText;
			}
		}

		#endregion

		#region Optional procedures

		/// <summary>
		/// Gets a value indicating whether [IsTextSelection].
		/// Indicates whether text is selected or not.
		/// </summary>
		/// <value>
		/// 	<c>true</c> if [is text selection]; otherwise, <c>false</c>.
		/// </value>
		[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public bool IsTextSelection
		{
			get
			{
				return m_selectionEnabled;
			}
		}

		/// <summary>
		/// Gets or sets the TextSelectionMode.
		/// Indicates the mode of selection.
		/// </summary>
		/// <value>The text selection mode.</value>
		[Category("Behavior")]
		public UITextBoxSelectionMode TextSelectionMode
		{
			get
			{
				return m_selectionMode;
			}
			set
			{
				m_selectionMode = value;
			}
		}
		/// <summary>
		/// Determines whether [should serialize text selection mode].
		/// </summary>
		/// <returns>
		/// 	<c>true</c> if [should serialize text selection mode]; otherwise, <c>false</c>.
		/// </returns>
		protected virtual bool ShouldSerializeTextSelectionMode()
		{
			return this.TextSelectionMode != UITextBoxSelectionMode.DoubleClick;
		}
		/// <summary>
		/// Resets the text selection mode.
		/// </summary>
		public virtual void ResetTextSelectionMode()
		{
			this.TextSelectionMode = UITextBoxSelectionMode.DoubleClick;
		}

		/// <summary>
		/// Gets or sets the delay between the two single clicks that makes them double-click
		/// Used only in DoubleClick mode
		/// </summary>
		/// <value>The text selection double click delay.</value>
		[Category("Behavior")]
		public int TextSelectionDoubleClickDelay
		{
			get
			{
				return m_selectionDoubleClickDelay;
			}
			set
			{
				m_selectionDoubleClickDelay = value;
			}
		}

		/// <summary>
		/// Selects all text.
		/// </summary>
		public void SelectAll()
		{
			Select(0, this.Text.Length);
		}

		/// <summary>
		/// Selects the specified text in the control.
		/// </summary>
		/// <param name="selStart">The start of text.</param>
		/// <param name="selLength">Length of the text to be selected.</param>
		public void Select(int selStart, int selLength)
		{
			if (EnsureSelection(this.Text, selStart, selLength))
			{
				if (m_showCaret)
				{
					// Moving the selection restarts the blink timer with the caret shown, so the
					// caret stays visible while it moves.
					m_caretVisible = true;
					m_caretTimer.Enabled = false;
					// Disabling and re-enabling the timer restarts its 500 ms interval.
					m_caretTimer.Enabled = true;
				}

				Invalidate();
			}
		}	
		/// <summary>
		/// The the Paste method of Clipboard.
		/// </summary>
		public void Paste()
		{
			IDataObject iDataObject = Clipboard.GetDataObject();
			if (iDataObject != null && iDataObject.GetDataPresent(typeof(string)))
			{
				this.Paste(Convert.ToString(iDataObject.GetData(typeof(string))));
			}
		}

		/// <summary>
		/// Pastes the specified string..
		/// </summary>
		/// <param name="str">The string.</param>
		public void Paste(string str)
		{
			this.Paste(str, false);
		}

		/// <summary>
		/// Pastes the specified string.
		/// </summary>
		/// <param name="str">The string.</param>
		/// <param name="selectStr">if set to <c>true</c> [select string].</param>
		public void Paste(string str, bool selectStr)
		{
			// The insertion point is the lower end of a possibly backwards selection. It is taken
			// before Delete removes the selected range.
			int selStart = this.SelectionStart + (this.SelectionLength < 0 ? this.SelectionLength : 0);
			if (Math.Abs(this.SelectionLength) > 0)
			{
				Delete();
			}
			// Casing is applied before inserting. In Numeric mode a string with any non-digit
			// becomes null, so the whole paste is dropped, although the selection was already
			// deleted.
			str = ApplyCharacterCasing(str);
			if (string.IsNullOrEmpty(str))
			{
				return;
			}
			// If MaxLength is 0 or negative, the limit falls back to 32767. Input that would go
			// past the limit is cut short. For example, with limit 10, text length 8 and a
			// 5-character paste, only 2 characters are inserted.
			int charsForInsert = (MaxLength > 0) ? MaxLength : 32767;
			if (this.Text.Length < charsForInsert)
			{
				charsForInsert -= this.Text.Length;
				charsForInsert = (charsForInsert < str.Length) ? charsForInsert : str.Length;
				this.Text = this.Text.Insert(selStart, str.Substring(0, charsForInsert));
				// If selectStr is set, the inserted text is selected. Otherwise the caret is
				// placed just after it.
				this.Select(selStart + ((selectStr) ? 0 : charsForInsert), ((selectStr) ? charsForInsert : 0));
			}
		}


		/// <summary>
		/// Ensures that IsTextSelection is true
		/// </summary>
		public void BeginTextSelection()
		{
			m_selectionEnabled = true;
		}

		/// <summary>
		/// Ensures that IsTextSelection is false
		/// </summary>
		public void EndTextSelection()
		{
			m_selectionEnabled = false;
		}
		#endregion

		#endregion

		#region Private stuff

		/// <summary>
		/// Updates the size of the document.
		/// </summary>
		/// <param name="text">rectangle dimensions of the text scroller.</param>
		/// <returns></returns>
		private void UpdateDocumentSize(string text)
		{
			if (this.IsLayoutSuspended)
			{
				return;
			}
			// Visibility is updated before measuring, and a change clears the margins, so
			// ContentRectangle below uses the current buttons.
			if (ComputeButtonsVisibility())
			{
				m_buttonsMargins = InvalidMargin;
			}
			using (Graphics gr = this.CreateGraphics())
			{
				int lineCount = 0;
				int width = 0;
				int height = 0;
				if (this.Multiline)
				{					
					// The wrap width is the content width minus the button margins.
					int clientWidth = ContentRectangle.Width;					
					bool parseColors = false;					
					DrawTextHelper.WrapTextData wrapData = DrawTextHelper.WrapText(gr, text, this.Font, this.WordWrap ? clientWidth : int.MaxValue, parseColors);
					width = wrapData.Width;
					height = wrapData.LineHeight;
					lineCount = wrapData.Lines.Length;
				}
				else
				{
					// Empty text is measured as "X" so that an empty box still gets one line of
					// height. Its width stays 0.
					Size size = DrawTextHelper.MeasureString(gr, string.IsNullOrEmpty(text) ? "X" : text, Font);
					width = string.IsNullOrEmpty(text) ? 0 : size.Width;
					height = size.Height;
					lineCount = 1;
				}
				if (lineCount < 1)
				{
					lineCount = 1;
				}
				SetDocument(lineCount, width, height, 1);

				//detect direction of scrolling
				ScrollDirection dir = ScrollDirection.None;
				Size doc = DocumentSize;
				Size view = ContentSize;
				// Touch scrolling is enabled only on the axes where the document is larger than
				// the view.
				if (doc.Width > view.Width)
					dir |= ScrollDirection.Horizontal;
				if (doc.Height > view.Height)
					dir |= ScrollDirection.Vertical;
				TouchScrollDirection = dir;
			}
		}

		/// <summary>
		/// Sets the background dirty.
		/// </summary>
		private void SetBackgroundDirty()
		{
			SetBackgroundDirty(Rectangle.Empty);
		}
		/// <summary>
		/// Sets the background dirty.
		/// </summary>
		/// <param name="r">The r.</param>
		private void SetBackgroundDirty(Rectangle r)
		{
			if (r.IsEmpty)
			{
				Invalidate();
			}
			else
			{
				Invalidate(r);
			}
		}

		/// <summary>
		/// Determines whether [is default text] [the specified text].
		/// </summary>
		/// <param name="text">The text.</param>
		/// <returns>
		/// 	<c>true</c> if [is default text] [the specified text]; otherwise, <c>false</c>.
		/// </returns>
		private bool IsDefaultText(string text)
		{
			// Placeholder text shows when Text is empty and the box is not focused. In
			// UnlessEditing mode it also shows while focused.
			return string.IsNullOrEmpty(text)
				&& (!this.Focused || DefaultTextVisibleMode == UITextBoxDefaultTextVisibleMode.UnlessEditing);
		}
		/// <summary>
		/// Ensures the selection.
		/// </summary>
		/// <param name="text">The text.</param>
		/// <param name="selStart">The sel start.</param>
		/// <param name="selLength">Length of the sel.</param>
		/// <returns></returns>
		private bool EnsureSelection(string text, int selStart, int selLength)
		{
			// Only one branch runs. When selStart is clamped to 0 or to text.Length, the multiline
			// gap check below is skipped for that call.
			if (selStart < 0)
			{
				selStart = 0;
			}
			else if (selStart > text.Length)
			{
				selStart = text.Length;
			}
			else if (this.Multiline)
			{			
				// Multiline only. If the new caret end falls in the gap between one wrapped line's
				// end and the next line's Index, it is nudged one step further in the direction of
				// travel, so it never rests on a position that no line owns. This is the gap left
				// by a consumed line break.
				int oldEnd = m_selStart + m_selLength;
				int newEnd = selStart + selLength;				
				using (Graphics gr = this.CreateGraphics())
				{
					bool parseColors = false;

					DrawTextHelper.WrapTextData wrapData = DrawTextHelper.WrapText(gr, text, Font, this.WordWrap ? this.ContentRectangle.Width : int.MaxValue, parseColors);
					
					int lineCount = wrapData.Lines.Length;
					int lastLineEnd = -1;

					for (int line = 0; line < lineCount; line++)
					{
						DrawTextHelper.DrawLineData l = wrapData.Lines[line];
						if ((lastLineEnd >= 0) && (newEnd > lastLineEnd) && (newEnd < l.Index))
						{
							if (selLength == 0)
							{
								if (oldEnd < newEnd)
									selStart++;
								else
									selStart--;
							}
							else
							{
								if (oldEnd < newEnd)
									selLength++;
								else
									selLength--;
							}
							break;
						}
						lastLineEnd = l.Index + l.Length;
					}
				}
			}
			
			// Make sure that newly calculated selLength does not exceed text boundary.
			if (selStart + selLength > text.Length) selLength = text.Length - selStart;
			// Make sure that newly calculated selLength does not precede backwards the selStart.
			else if (selStart + selLength < 0) selLength = -selStart;
			// Returns true only when something changed, so callers can skip the caret reset and
			// the repaint.
			if ((m_selStart != selStart) || (m_selLength != selLength))
			{
				m_selStart = selStart;
				m_selLength = selLength;
				return true;
			}
			return false;

		}


		/// <summary>
		///	Uses to modify edit control point to be at clientsize.
		/// </summary>
		/// <param name="point">The point.</param>
		internal override void TransformToContainer(ref Point point)
		{
			base.TransformToContainer(ref point);
			// These transforms map between container coordinates and scrolled content coordinates.
			// The order is reversed in TransformFromContainer, so the two calls undo each other.
			point.X -= (ViewOrigin.X - ScrollPosition.X);
			point.Y -= (ViewOrigin.Y - ScrollPosition.Y);

			Point drawLocation = ContentLocation;
			Point clientLocation = ClientRectangle.Location;
			point.X -= (drawLocation.X - clientLocation.X);
			point.Y -= (drawLocation.Y - clientLocation.Y);
		}

		/// <summary>
		///	Uses to modify edit control point from clientsize.
		/// </summary>
		/// <param name="point">The point.</param>
		internal override void TransformFromContainer(ref Point point)
		{
			base.TransformFromContainer(ref point);
			point.X += (ViewOrigin.X - ScrollPosition.X);
			point.Y += (ViewOrigin.Y - ScrollPosition.Y);

			Point drawLocation = ContentLocation;
			Point clientLocation = ClientRectangle.Location;
			point.X += (drawLocation.X - clientLocation.X);
			point.Y += (drawLocation.Y - clientLocation.Y);
		}

		/// <summary>
		/// Computes the buttons visibility.
		/// </summary>
		/// <returns></returns>
		private bool ComputeButtonsVisibility()
		{
			bool changed = false;
			if (m_buttons != null)
			{
				bool isEmpty = string.IsNullOrEmpty(this.Text);
				// Change events are suspended while Visible is toggled, so ButtonsChanged does not
				// run UpdateDocumentSize again in the middle of this loop.
				m_buttons.SuspendChangeEvents = true;
				foreach (UITextBoxButton btn in m_buttons)
				{
					// The button visibility rules are as the code tests them. Never buttons are
					// hidden. WhileEditing buttons are hidden when the text is empty.
					// UnlessEditing buttons are hidden when the text is not empty. The return
					// value tells whether any button flipped its visibility.
					if (btn.VisibleMode == UITextBoxButtonVisibleMode.Never ||
						(btn.VisibleMode == UITextBoxButtonVisibleMode.WhileEditing && isEmpty != false) ||
						(btn.VisibleMode == UITextBoxButtonVisibleMode.UnlessEditing && isEmpty != true))
					{
						changed |= btn.Visible;
						btn.Visible = false;
					}
					else
					{
						changed |= !btn.Visible;
						btn.Visible = true;
					}
				}
				m_buttons.SuspendChangeEvents = false;
			}
			return changed;
		}

		/// <summary>
		/// Computes the buttons layout.
		/// </summary>
		private void ComputeButtonsLayout()
		{
			if (m_buttons == null)
			{
				m_buttonsMargins = Point.Empty;
				return;
			}
			bool hasLeftBtns = false, hasRightBtns = false;
			Point margins = Point.Empty;
			m_buttons.SuspendChangeEvents = true;
			foreach (UIButton btn in m_buttons)
			{
				if (btn.Visible)
				{					
					// Every visible button adds its width plus ButtonSpace to the margin on its
					// side. On a side that has buttons, the last ButtonSpace is then swapped for
					// ButtonTextSpace. For example, two left buttons of width 16 with spacing 5
					// and text spacing 8 give 16+5+16+8 = 45.
					int width = btn.Size.Width + m_buttonSpace;
					if (btn.HorizontalAlignment == HAlignment.Right)
					{
						margins.Y += width;
                        hasRightBtns = true;
					}
					else
					{
						margins.X += width;
						hasLeftBtns = true;
					}
				}
			}
			if (hasLeftBtns)
			{
				margins.X += m_buttonTextSpace - m_buttonSpace;
			}
			if (hasRightBtns)
			{
				margins.Y += m_buttonTextSpace - m_buttonSpace;
			}
			m_buttonsMargins = margins;
			margins = Point.Empty;
			foreach (UIButton btn in m_buttons)
			{
				if (btn.Visible)
				{
					btn.VerticalAlignment = VAlignment.Center;
					// A second pass places the buttons. Each one is offset by the widths of the
					// buttons before it on the same side.
					btn.Margin = new Thickness(margins.X, 0, margins.Y, 0);
					btn.SetFlags(ElementInternalFlags.RecalculateBounds, true);
					int width = btn.Size.Width + m_buttonSpace;
					if (btn.HorizontalAlignment == HAlignment.Right)
					{
						margins.Y += width;
					}
					else
					{
						margins.X += width;
					}
				}
			}
			m_buttons.SuspendChangeEvents = false;
		}

		/// <summary>
		/// Gets the button from point.
		/// </summary>
		/// <param name="x">The x.</param>
		/// <param name="y">The y.</param>
		/// <returns></returns>
		private UIButton GetButtonFromPoint(int x, int y)
		{
			Point loc = ClientRectangle.Location;
			// Button bounds are relative to the client area, so the point is shifted into that
			// space before hit-testing.
			x -= loc.X;
			y -= loc.Y;
			foreach (UIButton button in this.Buttons)
			{
				if (button.IsEnabledVisible && button.Bounds.Contains(x, y))
				{
					return button;
				}
			}
			return null;
		}
		/// <summary>
		/// Draws the buttons.
		/// </summary>
		/// <param name="e">The <see cref="Renvaren.UIElements.UIPaintEventArgs"/> instance containing the event data.</param>
		private void DrawButtons(UIPaintEventArgs e)
		{
			UIClip oldClip = e.Clip;
			Rectangle rect = ClientRectangle;
			Point p = Location;
			rect.Offset(p.X, p.Y);
			// The buttons are clipped to the client rectangle, and the caller's clip is restored
			// afterwards.
			using (Region clipReg = new Region(rect))
			{
				e.SetClip(clipReg);
				if (m_buttons != null)
				{
					m_buttons.SuspendChangeEvents = true;
					Rectangle bounds;
					foreach (UIButton button in m_buttons)
					{
						if (button.Visible)
						{
							bounds = button.Bounds;
							bounds.Offset(rect.X, rect.Y);
							if (e.Clip.Rectangle.IntersectsWith(bounds))
							{
								button.DrawElement(e, bounds.Location);
							}
						}
					}
					m_buttons.SuspendChangeEvents = false;
				}
			}
			e.SetClip(oldClip);
		}
		#endregion

		#region Internal properties
		#endregion

		#region Internal procedures
		/// <summary>
		/// Uses when background is painted.
		/// </summary>
		/// <param name="e"></param>
		/// <param name="p"></param>
		protected internal override void OnPaintBackground(UIPaintEventArgs e, Point p)
		{
			base.OnPaintBackground(e, p);
			DrawButtons(e);
		}

		/// <summary>
		/// Uses when foreground is painted.
		/// </summary>
		/// <param name="e"></param>
		/// <param name="r"></param>
		protected override void OnPaint(UIPaintEventArgs e, Rectangle r)
		{
			Graphics gr = e.Graphics;
			string text = this.DisplayText;
			SolidBrush brush = this.DrawForeBrush;
			SolidBrush shadowBrush = this.ActualDrawObjects.ShadowForeBrush;
			Font font = this.DrawFont;
			bool isDefaultText = this.IsDefaultText(text);
			Font defaultTextFont = null;
			if (isDefaultText)
			{
				defaultTextFont = DefaultTextFont;
				text = DefaultText;
				if (defaultTextFont != null)
				{
					font = defaultTextFont;
				}
				if (m_defaultTextColorBrush != null)
				{
					brush = m_defaultTextColorBrush;
				}
			}
			int selectionEnd = SelectionStart + SelectionLength;
			if (Multiline)
			{
				DrawMultiLine(e, text, font, brush, shadowBrush, r, isDefaultText);
			}
			else
			{
				DrawSingleLine(e, text, font, brush, shadowBrush, r, isDefaultText);
			}

			if (m_caretVisible)
			{
				// The caret is placed from DisplayText, not the placeholder, and uses the
				// placeholder font whenever the placeholder is showing.
				DrawCaret(gr, this.DisplayText, font, r, selectionEnd);
			}
		}

		private void DrawCaret(Graphics gr, string text, Font font, Rectangle rect, int selectionEnd)
		{
			int rightPos = rect.Right;
			if (this.Multiline)
			{
				bool parseColors = false;
				DrawTextHelper.WrapTextData wrapData = DrawTextHelper.WrapText(gr, text, font, this.WordWrap ? rect.Width : int.MaxValue, parseColors);
				int selX = 0;
				int selWidth = 0;
				for (int line = 0, n = wrapData.Lines.Length; line < n; line++)
				{
					DrawTextHelper.DrawLineData l = wrapData.Lines[line];
					int len = selectionEnd - l.Index;
					bool movedLine = false;
					// If the caret index comes before this line's Index and the previous line was
					// soft-wrapped, the caret belongs at the end of that previous line. The loop
					// steps back one line and one line height.
					if (len < 0 && line - 1 >= 0 && wrapData.Lines[line - 1].Wrap)
					{
						l = wrapData.Lines[line - 1];
						len = selectionEnd - l.Index;
						rect.Y -= wrapData.LineHeight;
						movedLine = true;
					}
					// A caret equal to a line's length counts as on that line only when the line
					// ends without a wrap. On a wrapped line the same index is treated as the
					// start of the next line.
					if (len < l.Length || (!l.Wrap && len == l.Length) || movedLine)
					{
						string selectStr = text.Substring(l.Index, len);
						Size size = DrawTextHelper.MeasureString(gr, selectStr, font);
						selX = size.Width;
						selWidth = l.Width;
						break;
					}
					else
					{
						if (line < n - 1)
						{
							rect.Y += wrapData.LineHeight;
						}
					}
				}
				rect.X += OddAlignOffset(rect.Width - selWidth);
				rect.X += selX - ScrollPosition.X;
				if (rect.X >= rightPos)
				{
					// If the caret would start at or past the right edge, it is pulled back so it
					// ends at that edge and stays visible. For example, with edge 100, x 103 and
					// width 2, x becomes 98.
					rect.X -= this.CaretWidth - (rect.X - rightPos);
				}
				rect.Y += -ScrollPosition.Y;
				rect.Height = wrapData.LineHeight;
				rect.Width = this.CaretWidth;
				gr.FillRectangle(m_caretBrush, rect);
			}
			else
			{
				Size size = DrawTextHelper.MeasureString(gr, string.IsNullOrEmpty(text) ? "X" : text, font);
				int width = string.IsNullOrEmpty(text) ? 0 : size.Width;
				int textHeight = size.Height;
				if (width > rect.Width)
				{
					width = rect.Width;
				}
				rect.X += OddAlignOffset(rect.Width - width);
				rect.X += -ScrollPosition.X;
				rect.Width = this.CaretWidth;
				rect.Y += (rect.Height - textHeight) / 2;
				rect.Height = textHeight;
				if (selectionEnd > text.Length)
				{
					selectionEnd = text.Length;
				}
				string selectedText = text.Substring(0, selectionEnd);
				int selectorWidth = DrawTextHelper.MeasureString(gr, selectedText, font).Width;
				rect.X += selectorWidth;
				if (rect.X >= rightPos)
				{
					rect.X -= this.CaretWidth - (rect.X - rightPos);
				}
				gr.FillRectangle(m_caretBrush, rect);
			}
		}

		private void DrawSingleLine(UIPaintEventArgs e, string text, Font font, SolidBrush brush, SolidBrush shadowBrush, Rectangle rect, bool isDefaultText)
		{
			Graphics gr = e.Graphics;
			Size size = DrawTextHelper.MeasureString(gr, string.IsNullOrEmpty(text) ? "X" : text, font);
			int width = string.IsNullOrEmpty(text) ? 0 : size.Width;
			int textHeight = size.Height;
			if (width > rect.Width)
			{
				width = rect.Width;
			}
			rect.X += OddAlignOffset(rect.Width - width);
			rect.X += -ScrollPosition.X;
			// The width includes the scroll offset, so text shifted left by scrolling is still
			// drawn up to the right edge.
			rect.Width = width + ScrollPosition.X;
			rect.Y += (rect.Height - textHeight) / 2;
			rect.Height = textHeight;

			if (m_singleLineFormat == null)
			{
				m_singleLineFormat = new StringFormat();
				m_singleLineFormat.FormatFlags = StringFormatFlags.NoWrap | StringFormatFlags.NoClip;
			}

			// Selection colors are used only when focused, or when HideSelection is off, and only
			// for a non-empty selection.
			if (isDefaultText || ((!this.Focused && this.HideSelection) || this.SelectionLength == 0))
			{
				DrawTextHelper.DrawString(e, text, font, brush, shadowBrush, rect, m_singleLineFormat);
			}
			else	//we have selection
			{
				int selStart = this.SelectionStart + (this.SelectionLength < 0 ? this.SelectionLength : 0);
				int selLength = Math.Abs(this.SelectionLength);
				Rectangle r = rect;

				if (selStart < 0)
				{
					selLength = selLength + selStart;
					selStart = 0;
				}

				if (selStart > 0)
				{
					string startText = text.Substring(0, selStart);
					Size startSize = DrawTextHelper.MeasureString(gr, startText, font);
					width = startSize.Width;

					if (width > rect.Width)
					{
						width = rect.Width;
					}
					r.Width = width;
					DrawTextHelper.DrawString(e, startText, font, brush, shadowBrush, r, m_singleLineFormat);
					r.X += width;
				}

				using (SolidBrush selBrush = new SolidBrush(this.SelectedForeColor))
				{
					using (SolidBrush selBackBrush = new SolidBrush(this.SelectedBackColor))
					{
						// Each segment is drawn only while the running x is still inside the
						// visible width.
						if (r.X - rect.X < rect.Width)
						{
							string selText = text.Substring(selStart, selLength);
							Size selSize = DrawTextHelper.MeasureString(gr, selText, font);
							width = selSize.Width;
							r.Width = width;
							gr.FillRectangle(selBackBrush, r);
							DrawTextHelper.DrawString(e, selText, font, selBrush, shadowBrush, r, m_singleLineFormat);
							r.X += width;
						}
					}
				}

				if ((text.Length > (selStart + selLength)) && (r.X - rect.X < rect.Width))
				{
					string endText = text.Substring(selStart + selLength);
					width = DrawTextHelper.MeasureString(gr, endText, font).Width;
					r.Width = width;
					DrawTextHelper.DrawString(e, endText, font, brush, shadowBrush, r, m_singleLineFormat);
					r.X += width;
				}
			}
		}

		private void DrawMultiLine(UIPaintEventArgs e, string text, Font font, SolidBrush brush, SolidBrush shadowBrush, Rectangle rect, bool isDefaultText)
		{
			// selStart -1 means no selection should be highlighted.
			int selStart = -1, selLength = 0;
			if (!isDefaultText)
			{
				if (this.Focused || !this.HideSelection)
				{
					if (this.SelectionLength != 0)
					{
						selStart = this.SelectionStart + (this.SelectionLength < 0 ? this.SelectionLength : 0);
						selLength = Math.Abs(this.SelectionLength);
					}
				}
			}

			using (SolidBrush selBrush = new SolidBrush(this.SelectedForeColor))
			{
				using (SolidBrush selBackBrush = new SolidBrush(this.SelectedBackColor))
				{                   
					DrawStringOptions options = DrawStringOptions.Multiline;
					if (!this.WordWrap)
					{
						options |= DrawStringOptions.NoWrap;
					}
                    Rectangle containerRect = Rectangle.Empty;
                    TextSelection textSelection = new TextSelection(selStart, selLength, selBrush, selBackBrush);
                    DrawTextHelper.DrawAlignedString(e, text, font, brush, shadowBrush, ref textSelection, rect, this.TextAlignment, options, null, new Point(-this.ScrollPosition.X, -this.ScrollPosition.Y), out containerRect);                    
				}
			}
		}

		/// <summary>
		/// Called when the size of this element has changed.
		/// </summary>
		/// <param name="newCtrlSize">The new ctrl size.</param>
		protected override void OnResize(Size newCtrlSize)
		{
			m_buttonsMargins = InvalidMargin;
			UpdateDocumentSize(this.DisplayText);
			base.OnResize(newCtrlSize);
		}

		/// <summary>
		/// A procedure that is called when a layout is changed somewhere on this element.
		/// Should not redefined.
		/// </summary>
		protected override void OnLayoutChanged(EventArgs arg)
		{
			UpdateDocumentSize(this.DisplayText);
			base.OnLayoutChanged(arg);
		}

		/// <summary>
		/// Called when after layout is finished.
		/// </summary>
		protected internal override void OnLayoutUpdated()
		{
			UpdateDocumentSize(this.DisplayText);
			base.OnLayoutUpdated();
		}
		#region Handle mouse events
		/// <summary>
		/// Handles the OnMouseDown event.
		/// </summary>
		/// <param name="e">The e.</param>
		protected internal override void OnMouseDown(UIMouseEventArgs e)
		{
			if (e.Button == MouseButtons.Left)
			{                
                Point loc = e.Location;
				UIButton button = GetButtonFromPoint(loc.X, loc.Y);
				if (button != null)
				{
					StopScroll();
					e.Set(button, true);
					button.OnMouseDown(e);
					return;
				}

				if (this.TextSelectionMode == UITextBoxSelectionMode.DoubleClick)
                {
                    EndTextSelection();
                }

                // In DoubleClick mode, a press becomes a selection only when it comes within
                // TextSelectionDoubleClickDelay ms of the previous press. Otherwise the press is
                // passed to the scroll view so it can start a touch scroll.
                if (this.TextSelectionMode != UITextBoxSelectionMode.Always &&
                	!this.IsTextSelection &&
					this.ContentRectangle.Contains(e.Location))
                {                    
					int oldClickTime = m_selectionMouseClickTime;
					// Environment.TickCount wraps around, and the Math.Abs difference treats a
					// wrap as a long gap. That gap is longer than the delay, so the press becomes
					// a scroll.
					m_selectionMouseClickTime = Environment.TickCount;
					if (this.TextSelectionMode == UITextBoxSelectionMode.None ||
						this.TextSelectionMode == UITextBoxSelectionMode.AutoOff ||
						this.IsScrolling ||
						Math.Abs(m_selectionMouseClickTime - oldClickTime) > this.TextSelectionDoubleClickDelay)
					{
						base.OnMouseDown(e);
						return;
					}
                }

                // Reached for Always mode, for an active selection, for a press outside the
                // content area, and for a quick second press. The caret is placed at the press
                // point.
                BeginTextSelection();
                int pos = GetCharIndexFromPoint(e.Location.X, e.Location.Y, false);
                this.Select(pos, 0);
                this.ScrollToCaret();
			}
		}

		/// <summary>
		/// Handles the OnMouseMove event.
		/// </summary>
		/// <param name="e">The e.</param>
		protected internal override void OnMouseMove(UIMouseEventArgs e)
		{
			if (e.Button == MouseButtons.Left && IsTextSelection)
			{                
                Point loc = e.Location;
				int pos = GetCharIndexFromPoint(loc.X, loc.Y, true);
				// The anchor stays at SelectionStart and the signed length follows the pointer,
				// which may be negative when dragging left.
				this.Select(this.SelectionStart, pos - this.SelectionStart);
				ScrollToCaret();
				Refresh();
			}
			else
			{
				base.OnMouseMove(e);
			}
		}

		/// <summary>
		/// Handles the OnMouseUp event.
		/// </summary>
		/// <param name="e">The e.</param>
		protected internal override void OnMouseUp(UIMouseEventArgs e)
		{
			if (this.TextSelectionMode == UITextBoxSelectionMode.Always)
			{
				BeginTextSelection();
			}
			else if (this.TextSelectionMode != UITextBoxSelectionMode.None)
			{
				EndTextSelection();
			}
			base.OnMouseUp(e);
		}

		/// <summary>
		/// Handles the OnClick event.
		/// </summary>
		/// <param name="e"></param>
		protected internal override void OnClick(UIMouseEventArgs e)
		{
            if (e.HasTouchMove == GestureDirection.None && !IsTextSelection && e.Button == MouseButtons.Left)
            {
                int pos = GetCharIndexFromPoint(e.Location.X, e.Location.Y, false);
                this.Select(pos, 0);
                this.ScrollToCaret();
            }
			
			base.OnClick(e);
		}

		/// <summary>
		/// Handles the OnMouseGesture event.
		/// </summary>
		/// <param name="e">The e.</param>
		/// <param name="gesture">The gesture.</param>
		protected internal override void OnMouseGestureStarted(UIMouseEventArgs e, GestureDirection gesture)
		{
			if (!IsTextSelection)
			{
				base.OnMouseGestureStarted (e, gesture);
			}
		}
		#endregion

		#region Handle Key events
		/// <summary>
		/// Handles the OnKeyDown event.
		/// </summary>
		/// <param name="e">The e.</param>
		protected override void OnKeyDown(KeyEventArgs e)
		{			
            base.OnKeyDown(e);
            
            // some other element may be handled the key already
            if (!e.Handled)
            {
                // Marked handled up front. The branches below set it back to false when the key is
                // refused, for example in read-only mode.
                e.Handled = true;
                switch(e.KeyData)
                {
                    case Keys.Delete :				
                        if(!this.ReadOnly)
                        {
                            Delete();
                        }
                        else
                        {
                            e.Handled = false;
                        }
                        break;
                    case Keys.Up :
                    case Keys.Up | Keys.Shift :
                        e.Handled = UpKey(e.Shift);
                        break;
                    case Keys.Left :
                    case Keys.Left | Keys.Shift :
                        LeftKey(e.Shift);
                        break;
                    case Keys.Down :
                    case Keys.Down | Keys.Shift :
                        e.Handled = DownKey(e.Shift);
                        break;
                    case Keys.Right :
                    case Keys.Right | Keys.Shift :
                        RightKey(e.Shift);
                        break;
                    case Keys.Home:
                    case Keys.Home | Keys.Shift :
                        HomeKey(e.Shift);
                        break;
                    case Keys.End :
                    case Keys.End | Keys.Shift :
                        EndKey(e.Shift);
                        break;
                    case Keys.A | Keys.Control :				
                        SelectAll();
                        break;
                    case Keys.C | Keys.Control :
                        this.Copy();
                        break;
                    case Keys.V | Keys.Control :				
                        if(!this.ReadOnly)
                        {						
                            this.Paste();
                        }
                        else
                        {
                            e.Handled = false;
                        }
                        break;				
                    case Keys.X | Keys.Control :				
                        if(!this.ReadOnly)
                        {
                            Cut();
                        }
                        else
                        {
                            e.Handled = false;
                        }
                        break;
                    default:
                        // unhandeled keys
                        e.Handled = false;
                        break;
                }
            }
			// Runs even for keys another element handled, so the caret stays in view after any
			// key.
			ScrollToCaret();
		}

		/// <summary>
		/// Handles the OnKeyPress event.
		/// </summary>
		/// <param name="e">The e.</param>
		protected override void OnKeyPress(KeyPressEventArgs e)
		{
			base.OnKeyPress(e);
			if (!this.ReadOnly && !e.Handled)
			{
                char keychar = e.KeyChar;
                switch (keychar)
                {
                    case '\r':
                        EnterKey(false);
                        break;
                    case '\n':
                        EnterKey(true);
                        break;
                    case '\x001b':
						EscapeKey();
                        break;
                    case '\t':
						TabKey();
                        break;
                    case '\b':
                        Backspace();
                        break;
                    case '\x000b':
                        e.Handled = true;
                        break;
                    case '\x000c':
                        e.Handled = true;
                        break;
                    default:
                        // Other control characters below 32 are swallowed without inserting
                        // anything.
                        if (keychar >= 32)
                        {
							InsertChar(keychar);
                        }
                        e.Handled = true;
                        break;
                }
			}
			ScrollToCaret();
		}
		#endregion

		#region handle focus events
		/// <summary>
		/// Our procedure that handles the OnGotFocus event.
		/// </summary>
		protected internal override void OnGotFocus()
		{
			base.OnGotFocus ();
            ShowCaret();
            Invalidate();
		}

		/// <summary>
		/// Our procedure that handles the OnLostFocus event.
		/// </summary>
		protected internal override void OnLostFocus()
		{
            HideCaret();
            // Always mode keeps selection active after focus loss. Other modes except None end it.
            if (this.TextSelectionMode == UITextBoxSelectionMode.Always)
            {
                BeginTextSelection();
            }
            else if (this.TextSelectionMode != UITextBoxSelectionMode.None)
            {
                EndTextSelection();
            }
            // if textbox is scrolled, we need to repaint everything
            // (textbox doesn't repaint itself in response to focusing, nor selecting)
            Refresh();
			base.OnLostFocus ();
		}

		#endregion

		/// <summary>
		/// Our procedure that handles the OnEnabledChanged event.
		/// </summary>
		protected internal override void OnEnabledChanged()
		{
			base.OnEnabledChanged();
			Invalidate();
		}
		#endregion

		#region Events
		/// <summary>
		/// An event that is raised when button is clicked.
		/// </summary>
		[Category("Action"), Description("Occurs when the button is clicked.")] 
		public event UITextBoxButtonEventHandler ButtonClick; 
		/// <summary>
		/// A procedure that raises the ButtonClick event.
		/// </summary>
		/// <param name="e">The event arguments.</param>
		protected virtual void OnButtonClick(UITextBoxButtonEventArgs e)
		{
			if (ButtonClick != null)
			{
				ButtonClick(this, e);
			}
		}
		#endregion

		#region Internal procedures

		//implementation of caret timer tick event
		private void CaretTimerTick(object sender, EventArgs e)
		{
			// The caret stops blinking while any touch scroller is moving, which avoids repaints
			// during scrolling.
			if (TouchScrollHelper.NoActiveScrollers)
			{
				m_caretVisible = !m_caretVisible;
				this.Invalidate();
			}
		}

		//implementation of buttons event
		private void ButtonsInvalidated(object sender, UITextBoxButtonEventArgs e)
		{
			Rectangle bounds = e.Button.Bounds;
			Point loc = ClientRectangle.Location;
			bounds.Offset(loc.X, loc.Y);
			SetBackgroundDirty(bounds);
		}
		/// <summary>
		/// Buttonses the changed.
		/// </summary>
		/// <param name="sender">The sender.</param>
		/// <param name="e">The e.</param>
		private void ButtonsChanged(object sender, UITextBoxButtonEventArgs e)
		{
			m_buttonsMargins = InvalidMargin;
			UpdateDocumentSize(this.DisplayText);
			SetBackgroundDirty();
		}

		/// <summary>
		/// Buttonses the click.
		/// </summary>
		/// <param name="sender">The sender.</param>
		/// <param name="e">The e.</param>
		private void ButtonsClick(object sender, UITextBoxButtonEventArgs e)
		{
			OnButtonClick(e);
		}
		#endregion

		#region Private methods
		/// <summary>
		/// Handles the Enter key.
		/// </summary>
		/// <param name="ctrl">if set to <c>true</c> [CTRL is down].</param>
		private void EnterKey(bool ctrl)
		{
			if (this.Multiline)
			{
				// In multiline mode, plain Enter comes as '\r' and gives ctrl=false, while
				// Ctrl+Enter comes as '\n'. With AcceptsReturn true, Ctrl+Enter clicks the accept
				// button and plain Enter inserts a line break. With AcceptsReturn false, the roles
				// are swapped.
				if (this.AcceptButton != null && this.AcceptsReturn == ctrl)
				{
					this.AcceptButton.PerformClick();
				}
				else
				{
					this.Paste("\r\n");
				}
				return;
			}
			if (this.AcceptButton != null)
			{
				this.AcceptButton.PerformClick();
			}
		}

		/// <summary>
		/// Handles Tab key.
		/// </summary>
		private void TabKey()
		{
		}

		/// <summary>
		/// Handles Escape key.
		/// </summary>
		private void EscapeKey()
		{
		}

		/// <summary>
		/// Handles End key.
		/// </summary>
		/// <param name="shift">if set to <c>true</c> [shift is down].</param>
		private void EndKey(bool shift)
		{
			if(this.Multiline)
			{
				HandleMultilineKey(Keys.End, shift);
			}else
			{
				if (shift)
				{
					Select(this.SelectionStart, this.Text.Length - this.SelectionStart);
				}
				else
				{
					Select(this.Text.Length, 0);
				}
			}
		}

		/// <summary>
		/// Handles Home key.
		/// </summary>
		/// <param name="shift">if set to <c>true</c> [shift is down].</param>
		private void HomeKey(bool shift)
		{
			if(this.Multiline)
			{
				HandleMultilineKey(Keys.Home, shift);
			}else
			{
				if (shift)
				{
					Select(this.SelectionStart, -this.SelectionStart);
				}
				else
				{
					Select(0, 0);
				}
			}
		}

		/// <summary>
		/// Handles Right key.
		/// </summary>
		/// <param name="shift">if set to <c>true</c> [shift is down].</param>
		private void RightKey(bool shift)
		{
			if (shift)
			{
				Select(this.SelectionStart, this.SelectionLength + 1);
			}
			else
			{
				Select(this.SelectionStart + this.SelectionLength + 1, 0);
			}
		}

		/// <summary>
		/// Handles Down key.
		/// </summary>
		/// <param name="shift">if set to <c>true</c> [shift is down].</param>
		private bool DownKey(bool shift)
		{
			return this.Multiline && HandleMultilineKey(Keys.Down, shift);
		}

		/// <summary>
		/// Left key handling.
		/// </summary>
		/// <param name="shift">if set to <c>true</c> [shift is down].</param>
		private void LeftKey(bool shift)
		{
			if (shift)
			{
				Select(this.SelectionStart, this.SelectionLength - 1);
			}
			else
			{
				Select(this.SelectionStart + this.SelectionLength - 1, 0);
			}
		}

		/// <summary>
		/// Handles Up key.
		/// </summary>
		/// <param name="shift">if set to <c>true</c> [shift is down].</param>
		private bool UpKey(bool shift)
		{
			return this.Multiline && HandleMultilineKey(Keys.Up, shift);
		}

		/// <summary>
		/// Handles Backspace key.
		/// </summary>
		private void Backspace()
		{
			if (Math.Abs(this.SelectionLength) > 0)
			{
				this.Delete();
			}
			else if (this.SelectionStart > 0)
			{
				int len = 1;
				int start = this.SelectionStart - 1;
				if (start < this.Text.Length)
				{
					// CR LF and LF CR pairs are deleted as one unit, so Backspace never leaves
					// half of a line break behind.
					if ((this.Text[start] == '\n' && start - 1 >= 0 && this.Text[start - 1] == '\r') ||
						(this.Text[start] == '\r' && start - 1 >= 0 && this.Text[start - 1] == '\n'))
					{
						start--;
						len++;
					}
					this.Text = this.Text.Remove(start, len);
					this.Select(start, 0);
				}
			}
		}

		/// <summary>
		/// Handles Delete key.
		/// </summary>
		private void Delete()
		{
			string text = this.Text;
			int start = this.SelectionStart + (this.SelectionLength < 0 ? this.SelectionLength : 0);
			if (start < text.Length)
			{
				int len = Math.Abs(this.SelectionLength);
				if (len == 0) //only delete key was pressed
				{
					len++;
					if (start + 1 < text.Length)
					{
						// Delete removes a whole CR LF or LF CR pair at the caret, matching
						// Backspace.
						if ((text[start] == '\r' && text[start + 1] == '\n') ||
							(text[start] == '\n' && text[start + 1] == '\r'))
						{
							len++;
						}
					}
				}
				this.Text = text.Remove(start, len > 0 ? len : 1);
				this.Select(start, 0);
				if (m_showCaret)
				{
					m_caretVisible = true;
				}
				this.Invalidate();
			}
		}

		/// <summary>
		/// Inserts the char.
		/// </summary>
		/// <param name="c">The c.</param>
		private void InsertChar(char c)
		{
			this.Paste(c.ToString());
		}

		/// <summary>
		/// The the Copy method of Clipboard.
		/// </summary>
		private void Copy()
		{
			// Copy and Cut do nothing while a password character is set, so masked text never
			// reaches the clipboard.
			if (this.PasswordChar == '\0')
			{
				int selLength = Math.Abs(this.SelectionLength);
				if (selLength > 0)
				{
					int min = this.SelectionStart + (this.SelectionLength < 0 ? this.SelectionLength : 0);
					string str = this.Text.Substring(min, selLength);
					Clipboard.SetDataObject(str);
				}
			}
		}

		/// <summary>
		/// The the Cut method of Clipboard.
		/// </summary>
		private void Cut()
		{
			if (this.PasswordChar == '\0')
			{
				int selLength = Math.Abs(this.SelectionLength);
				if (selLength > 0)
				{
					this.Copy();
					this.Delete();
				}
			}
		}

		/// <summary>
		/// Applies the character casing.
		/// </summary>
		/// <param name="str">The text to which to apply the casing.</param>
		/// <returns>The text according to CharacterCasing property.</returns>
		[SuppressMessage("Microsoft.Usage", "CA1806:DoNotIgnoreMethodResults", MessageId = "System.Int32.TryParse(System.String,System.Int32@)"), SuppressMessage("Microsoft.Performance", "CA1804:RemoveUnusedLocals", MessageId = "result")]
		private string ApplyCharacterCasing(string str)
		{
			// Returns null for empty input and for rejected Numeric input. Callers treat null as
			// "nothing to insert".
			if (string.IsNullOrEmpty(str))
			{
				return null;
			}
			switch (this.CharacterCasing)
			{
				case UITextBoxCharacterCasing.Lower:
					return str.ToLower();
				case UITextBoxCharacterCasing.Upper:
					return str.ToUpper();
				case UITextBoxCharacterCasing.Numeric:
					foreach (char c in str)
					{
						if (!char.IsNumber(c))
						{
							return null;
						}
					}
					break;
			}
			return str;
		}

		/// <summary>
		/// The horizontal shift needed for the text alignment is the full free space for right
		/// alignment, half of it for center, and 0 for left. For example, with 40 px free, centered
		/// text shifts by 20.
		/// </summary>
		private int OddAlignOffset(int alignOffset)
		{
			Renvaren.Drawing.Alignment align = this.TextAlignment;
			if (align == Renvaren.Drawing.Alignment.TopRight ||
			    align == Renvaren.Drawing.Alignment.MiddleRight ||
			    align == Renvaren.Drawing.Alignment.BottomRight)
			{
				return alignOffset;
			}
			if (align == Renvaren.Drawing.Alignment.TopCenter ||
			    align == Renvaren.Drawing.Alignment.MiddleCenter ||
			    align == Renvaren.Drawing.Alignment.BottomCenter)
			{
				return alignOffset / 2;
			}
			return 0;
		}

		/// <summary>
		/// Get char index from point for clicked X,Y coordinates
		/// </summary>
		/// <param name="x"></param>
		/// <param name="y"></param>
		/// <param name="selecting"></param>
		/// <returns></returns>
		private int GetCharIndexFromPoint(int x, int y, bool selecting)
		{
			string text = this.DisplayText;
			if (this.IsDefaultText(text))
			{
				return 0;
			}
			Rectangle rect = ContentRectangle;
			if (!rect.IsEmpty)
			{
				if (!Multiline)
				{
					float offsetX = 0;
					int pos = (SelectionStart + SelectionLength);
					if (x < rect.Left)
					{
						// While dragging beyond the left or right edge, the caret moves one
						// character per move event, which makes the view auto-scroll. For a plain
						// click it jumps to the text start or end.
						return (selecting) ? pos -1 : 0;
					}
					if (x > rect.Right)
					{
						return (selecting) ? pos + 1 : text.Length;
					}
					x += ScrollPosition.X;
					using (Graphics g = CreateGraphics())
					{
						Size width = DrawTextHelper.MeasureString(g, text, this.Font);
						if (width.Width > rect.Width)
						{
							width.Width = rect.Width;
						}
						x -= OddAlignOffset(rect.Width - width.Width);

						for (int i = 0; i < text.Length; i++)
						{
							width = DrawTextHelper.MeasureString(g, text[i].ToString(), this.Font);

							// Hit-testing picks the character boundary nearest to x. A point left
							// of a character's midpoint maps before that character.
							if (x <= rect.X + offsetX + width.Width/2)
							{
								return i;
							}
							offsetX += width.Width;
						}
						return text.Length;
					}
				}else
				{					
					using (Graphics g = CreateGraphics())
					{
						Rectangle rectangle = rect;
						Font font = this.Font;
						bool parseColors = false;
						DrawTextHelper.WrapTextData wrap = DrawTextHelper.WrapText(g, text, font, this.WordWrap ? rectangle.Width : int.MaxValue, parseColors);
						int lineCount = wrap.Lines.Length;
						// The line under y is computed in document coordinates by adding the
						// vertical scroll offset. With line height 15, y 40 from the top and
						// scroll 30, the line index is 70 / 15 = 4.
						int lineIndex = (y - rect.Y + ScrollPosition.Y) / wrap.LineHeight;
						if (y < rect.Top)
						{
							lineIndex = (selecting) ? lineIndex - 1 : ScrollPosition.Y / wrap.LineHeight;
						}
						if (y > rect.Bottom)
						{
							lineIndex = (selecting) ? lineIndex + 1 : (ScrollPosition.Y + rect.Height) / wrap.LineHeight;
						}
						if (lineIndex < 0)
						{
							lineIndex = 0;
						}
						else if (lineIndex >= lineCount)
						{
							lineIndex = lineCount - 1;
						}
						DrawTextHelper.DrawLineData ld2 = wrap.Lines[lineIndex];

						// An empty final line is where the caret sits after a trailing line break,
						// so it maps to the end of the text.
						if (lineIndex == lineCount - 1 && ld2.Length == 0)
						{
							return text.Length;
						}
						x += ScrollPosition.X;

						int width = ld2.Width;
						if (width > rect.Width)
						{
							width = rect.Width;
						}
						x -= OddAlignOffset(rect.Width - width);

						float offsetX = 0;
						string line = text.Substring(ld2.Index, ld2.Length);
						for (int i = 0; i < line.Length; i++)
						{
							Size size = DrawTextHelper.MeasureString(g, line[i].ToString(), font);
							if (x <= rect.X + offsetX + size.Width / 2)
							{
								return ld2.Index + i;
							}
							offsetX += size.Width;
						}
						return ld2.Index + ld2.Length;
					}
				}
			}
			return 0;
		}
		/// <summary>
		/// Shows the blinking caret.
		/// </summary>
		private void ShowCaret()
		{
			m_caretVisible = true;
			m_showCaret = true;
			m_caretTimer.Enabled = true;
		}
		/// <summary>
		/// Hides the blinking caret.
		/// </summary>
		private void HideCaret()
		{
			m_caretTimer.Enabled = false;
			m_caretVisible = false;
			m_showCaret = false;
		}

		/// <summary>
		/// Scrolls to caret.
		/// If caret (current marker position) is not visible in the normal view
		/// port we must scroll it in.
		/// </summary>
		public void ScrollToCaret()
		{
			// first we recalculate control dimensions
			Rectangle rect = ContentRectangle;
			if (!rect.IsEmpty)
			{
				using (Graphics g = CreateGraphics())
				{
					Rectangle r = rect;
                    
                    string text = this.DisplayText;
                    bool isDefault = this.IsDefaultText(text);

                    // DisplayText can be empty. But in that case IsDefaultText true
                    // a then DefaultText in use and caret leads there!
                    if (isDefault) text = this.DefaultText;

                    // also choose appropriate font for computing offset
                    Font font = isDefault ? this.DefaultTextFont : this.Font;

                    int pos = isDefault ? 0 : (SelectionStart + SelectionLength);
                    ScrollToCaret(g, text, font, pos, r.Size);
				}
			}
		}
		/// <summary>
		/// Scrolls to caret.
		/// </summary>
		/// <param name="gr">The gr.</param>
        /// <param name="text">The text.</param>
        /// <param name="font">The font.</param>
        /// <param name="selectionEnd">The selection end.</param>
        /// <param name="size">The size.</param>
		private void ScrollToCaret(Graphics gr, string text, Font font, int selectionEnd, Size size)
		{
			Point oldPoint = ScrollPosition;
			if (Multiline)
			{
				bool parseColors = false;
				DrawTextHelper.WrapTextData wrapData = DrawTextHelper.WrapText(gr, text, font, this.WordWrap ? size.Width : int.MaxValue, parseColors);
				int selX = 0;
				int selWidth = 0;

				int lineCount = wrapData.Lines.Length;
				int textHeight = 0;
				for (int line = 0; line < lineCount; line++)
				{
					DrawTextHelper.DrawLineData l = wrapData.Lines[line];
					int len = selectionEnd - l.Index;
					bool movedLine = false;
					// This uses the same previous-wrapped-line rule as DrawCaret, so scrolling and
					// the drawn caret agree on which line holds the caret.
					if (len < 0 && line - 1 >= 0 && wrapData.Lines[line - 1].Wrap)
					{
						l = wrapData.Lines[line - 1];
						len = selectionEnd - l.Index;
						movedLine = true;
					}
					if (len < l.Length || (!l.Wrap && len == l.Length) || movedLine)
					{
						// With word wrap on, no line is wider than the view, so the horizontal
						// scroll is reset to 0 instead of being computed.
						if (WordWrap)
						{
							oldPoint.X = 0;
							break;
						}
						string selectStr = text.Substring(l.Index, len);
						Size size2 = DrawTextHelper.MeasureString(gr, selectStr, font);
						selX = size2.Width;
						// selWidth is the caret x relative to the view. If it is beyond the view
						// width, the view scrolls right by the excess. If it is negative, the view
						// scrolls left by that amount.
						selWidth = selX - oldPoint.X;
						if (selWidth > size.Width)
						{
							oldPoint.X += selWidth - size.Width;
							break;
						}
						else if (selWidth < 0)
						{
							oldPoint.X += selWidth;
							break;
						}
						break;
					}
					else
					{
						if (line < lineCount - 1)
						{
							textHeight += wrapData.LineHeight;
						}
					}
				}

				int selY = textHeight - oldPoint.Y;
				// Text shorter than the view never scrolls vertically. Otherwise the caret line is
				// brought fully into view, and a view scrolled past the document end is pulled
				// back.
				if (wrapData.Height < size.Height)
				{
					oldPoint.Y = 0;
				}
				else if (selY + wrapData.LineHeight > size.Height)
				{
					oldPoint.Y += selY + wrapData.LineHeight - size.Height;
				}
				else if (selY < 0)
				{
					oldPoint.Y += selY;
				}
				else if (wrapData.Height - size.Height < oldPoint.Y && oldPoint.Y > 0)
				{
					oldPoint.Y += wrapData.Height - size.Height - oldPoint.Y;
				}
			}
			else //single line
			{
				Size s = DrawTextHelper.MeasureString(gr, text, font);
				// nd1 is the visible width of the text from the current scroll offset. If it is
				// narrower than the view, the view scrolls back so that the text end meets the
				// right edge, but never below 0.
				int nd1 = s.Width - oldPoint.X;
				if (nd1 < size.Width)
				{
					oldPoint.X = oldPoint.X - (size.Width - nd1);
				}
				if (oldPoint.X < 0)
				{
					oldPoint.X = 0;
				}
				// selectionEnd must lie within text. The public overload passes 0 for the default
				// text, and EnsureSelection keeps the caret inside Text.
				string partialText = text.Substring(0, selectionEnd);
				int selectorWidth = DrawTextHelper.MeasureString(gr, partialText, font).Width;
				int nd3 = selectorWidth - oldPoint.X;
				if (nd3 > size.Width)
				{
					oldPoint.X += nd3 - size.Width;
				}
				else if (nd3 < 0)
				{
					oldPoint.X += nd3;
				}
			}
			if (oldPoint != ScrollPosition)
			{
				ScrollPosition = oldPoint;
			}
		}

		//determines up and down key
		private bool HandleMultilineKey(Keys key, bool shift)
		{
			Rectangle rect = this.ContentRectangle;
			if (!rect.IsEmpty)
			{
				using (Graphics gr = this.CreateGraphics())
				{
					Rectangle r = rect;
                    string text = this.DisplayText;
                    bool isDefaultText = this.IsDefaultText(text);
                    if (isDefaultText) return false;

                    Font font = this.Font;
					int selectionEnd = this.SelectionStart + this.SelectionLength;
                    bool parseColors = false;
                    DrawTextHelper.WrapTextData wrapData = DrawTextHelper.WrapText(gr, text, font, this.WordWrap ? r.Width : int.MaxValue, parseColors);

					int numLines = wrapData.Lines.Length;
					int length = 0;
					
					int line;
					for(line = 0; line < numLines; line++)
					{
						DrawTextHelper.DrawLineData l = wrapData.Lines[line];
						length = selectionEnd - l.Index;
						// Finds the line holding the caret, using the same end-of-line rule as
						// DrawCaret. After the loop, line equals numLines if no line matched.
						if(length < l.Length || (!l.Wrap && length == l.Length))
						{
							break;
						}
					}

					if (key == Keys.Up)
					{
						line--;
					}
					else if (key == Keys.Down)
					{
						line++;
					}
					
					if (line >= 0 && line < numLines)
					{
						DrawTextHelper.DrawLineData l = wrapData.Lines[line];
						if (key == Keys.Home)
						{
							length = 0;
						}
						else if (key == Keys.End)
						{
							// On a soft-wrapped line, End stops one character short, because
							// Length includes the character where the wrap happens. Placing the
							// caret at Length would put it on the next line.
							length = l.Length - (l.Wrap ? 1: 0);
						}
						else if (key == Keys.Down && line == numLines - 1 && l.Length == 0)
						{
							length = text.Length - l.Index;
						}
						else if (length > l.Length)
						{
							length = l.Length;
						}
						selectionEnd = l.Index + length;
					}

					if (shift)
					{
						Select(this.SelectionStart, selectionEnd - this.SelectionStart);
					}
					else
					{
						Select(selectionEnd, 0);
					}
				}
				// Returns true whenever the content area is not empty, even if the caret could not
				// move. Up and Down then mark the key as handled.
				return true;
			}
			return false;
		}
		#endregion
	}
}
