/*
 * Implements a numeric up-down element built from three lazily created children: an editable
 * UITextBox and two UISpinButtons, each registered as a template of this element. Data flows in
 * two directions. Setting Value, Minimum, Maximum, NoneValue or a format option clamps the value
 * and rebuilds the editor text through UpdateFormat and UpdateText. Typed text is turned back into
 * Value by ParseText on Enter, on losing focus, before each spin step, or on every edit when
 * AutoUpdateValue is set. Child rectangles are cached; any geometry change stores InvalidPosition
 * in m_plusButtonRect.X, and the next ContentRectangle read recomputes them through
 * PositionControls.
 */
using System;
using System.ComponentModel;
using System.ComponentModel.Design.Serialization;
using System.ComponentModel.Design;
using System.Drawing;
using System.Drawing.Design;
using System.Windows.Forms;
using System.Drawing.Drawing2D;
using System.Globalization;
using System.Runtime.CompilerServices;
using System.Windows.Forms.VisualStyles;

namespace Renvaren.UIElements
{
	public class UINumericUpDown : UIControl
	{
		/// <summary>
		/// Sentinel written into m_plusButtonRect.X to mark the cached child rectangles as stale;
		/// ContentRectangle tests only this field to decide whether PositionControls must run
		/// again.
		/// </summary>
		const int InvalidPosition = int.MinValue;

		UISpinButton m_plusButton;
		UISpinButton m_minusButton;
		/// <summary>
		/// Created on the first paint of the separator lines and only recoloured on later paints;
		/// Dispose releases it.
		/// </summary>
		SolidBrush m_innerLinesBrush;
		UITextBox m_textBox;
		UpDownAlignment m_upDownAlign;
		UpDownStyle m_upDownStyle;
		
		/// <summary>
		/// A negative count means no fixed precision: UpdateFormat then picks a general pattern,
		/// and the key handlers refuse the decimal separator.
		/// </summary>
		int m_decimalPlaces;
		bool m_thousandsSeparator;
		/// <summary>
		/// Composite pattern built by UpdateFormat from the hex, decimal-place and separator
		/// settings; the focused editor formats with it directly.
		/// </summary>
		string m_format;
		/// <summary>
		/// Optional user pattern with the value as argument 0; when non-empty it replaces
		/// m_formatStringDefault for the unfocused display and for DesiredSize.
		/// </summary>
		string m_formatString;
		/// <summary>
		/// Display pattern used when FormatString is empty; UpdateFormat replaces its first brace
		/// pair with m_format.
		/// </summary>
		string m_formatStringDefault;
		bool m_hexadecimal;
		bool m_readOnly;
		decimal m_value;
		decimal m_increment;
		decimal m_maximum;
		decimal m_minimum;
		bool m_allowNoneValue;
		string m_noneText;
		/// <summary>
		/// True when the control holds no number; it can only become true while m_allowNoneValue is
		/// set, and Text then returns m_noneText.
		/// </summary>
		bool m_noneValue;
		bool m_autoUpdateValue;

		bool m_autoSelectOnPlusMinus;
		bool m_autoCorrectValue;
		/// <summary>
		/// Raised by UpdateValue so that parsing the user's text into Value does not write a
		/// reformatted string back into the editor while typing.
		/// </summary>
		bool m_disableUpdateText;

		/// <summary>
		/// Last text seen by OnTextBoxTextChanged that passed the range check; restored when
		/// AutoCorrectValue rejects an edit.
		/// </summary>
		string m_oldValue;
		/// <summary>
		/// Mutes OnTemplateInvalidated while this element itself is changing its children, so each
		/// child change does not bounce back as a separate invalidation of this element.
		/// </summary>
		bool m_suspendTemplateInvalidate;
		/// <summary>
		/// Selection cache: kept while no text box exists, and reapplied by UpdateText after every
		/// text rewrite when m_autoSelectOnPlusMinus is set.
		/// </summary>
		int m_SelectionLength;
		int m_SelectionStart;

		/// <summary>
		/// Child rectangles in content coordinates, that is, relative to the area inside
		/// BorderOffset that ContentRectangle returns.
		/// </summary>
		Rectangle m_plusButtonRect;
		Rectangle m_minusButtonRect;
		Rectangle m_textBoxRect;
		int m_innerLinesThickness = 1;
		int m_upDownWidth = 12;
		/// <summary>
		/// Records whether focus left the whole control, so OnTextBoxGotFocus raises the element's
		/// GotFocus only when focus enters from outside.
		/// </summary>
		bool m_focusLost = true;

		public UINumericUpDown()
		{
			SetFlags(ElementInternalFlags.ClipRoundedBounds, ElementInternalFlags.TransparentMouse | ElementInternalFlags.AutoSizeMode | ElementInternalFlags.ClipRoundedBounds);
			m_layoutRules = LayoutBehaviorRules.MoveableAndSizeable;

			m_decimalPlaces = -1;
			m_thousandsSeparator = false;
			m_format = "{0}";
			m_formatString = "";
			m_formatStringDefault = "{0}";
			m_hexadecimal = false;
			
			m_autoSelectOnPlusMinus = true;

			m_value = 0;
			m_increment = 1;
			m_maximum = 100;
			m_minimum = 0;
			m_allowNoneValue = false;
			m_noneText = "None";
			m_noneValue = false;
			m_autoUpdateValue = false;

			m_plusButtonRect.X = InvalidPosition;
			m_SelectionStart = 0;
			// The initial selection spans as many characters as the default maximum prints: 100
			// gives 3, so the whole default number is selected.
			m_SelectionLength = m_maximum.ToString().Length;
			m_disableUpdateText = false;
			m_suspendTemplateInvalidate = false;
		}

		/// <summary>
		/// Detaches this element's handlers from each child that was created and disposes it, then
		/// clears the references; the lazy getters would create new children on a later access.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if (disposing)
			{
				if (m_plusButton != null)
				{
					m_plusButton.SpinChanged -= OnPlusButtonSpinChanged;
					m_plusButton.Invalidated -= OnTemplateInvalidated;
					m_plusButton.Dispose();
				}
				if (m_minusButton != null)
				{
					m_minusButton.SpinChanged -= OnMinusButtonSpinChanged;
					m_minusButton.Invalidated -= OnTemplateInvalidated;
					m_minusButton.Dispose();
				}
				if (m_textBox != null)
				{
					m_textBox.Dispose();
					m_textBox.KeyDown -= OnTextBoxKeyDown;
					m_textBox.KeyPress -= OnTextBoxKeyPress;
					m_textBox.KeyUp -= OnTextBoxKeyUp;
					m_textBox.GotFocus -= OnTextBoxGotFocus;
					m_textBox.LostFocus -= OnTextBoxLostFocus;
					m_textBox.TextChanged -= OnTextBoxTextChanged;
					m_textBox.Invalidated -= OnTemplateInvalidated;
				}
				if (m_innerLinesBrush != null)
				{
					m_innerLinesBrush.Dispose();
				}
			}
			m_plusButton = null;
			m_minusButton = null;
			m_textBox = null;
			m_innerLinesBrush = null;
			base.Dispose(disposing);
		}

		/// <summary>
		/// Scales the strip width and separator thickness by the horizontal factor, truncating
		/// fractions. For example, width 12 at factor 1.5 becomes 18 while thickness 1 stays 1.
		/// Children are scaled with invalidation muted, and the layout is marked stale.
		/// </summary>
		protected override void ScaleElement(System.Drawing.SizeF factor, BoundsSpecified specified)
		{
			if (specified != BoundsSpecified.None)
			{
				m_suspendTemplateInvalidate = true;
				UpDownWidth = (int)(this.m_upDownWidth * factor.Width);
				UpDownBorderThickness = (int)(this.m_innerLinesThickness * factor.Width);
				m_plusButtonRect.X = UINumericUpDown.InvalidPosition;
				PlusButton.Scale(factor, specified);
				MinusButton.Scale(factor, specified);
				TextBox.Scale(factor, specified);
				m_suspendTemplateInvalidate = false;
			}
			base.ScaleElement(factor, specified);
		}

		/// <summary>
		/// Builds a borderless, unfocusable button in window system colours whose pressed state
		/// inverts them, so keyboard focus stays in the text box. It is virtual so subclasses can
		/// supply other buttons; the getters add the adornment and handlers afterwards.
		/// </summary>
		protected virtual UISpinButton CreateSpinButton()
		{
			UISpinButton sb = new UISpinButton();
			sb.IsFocusable = false;
			sb.BorderThickness = 0;
			sb.RoundedCornerRadius = 0;
			sb.BackColor = SystemColors.Window;
			sb.ForeColor = SystemColors.WindowText;
			
			sb.PressedBackground.BackColor = SystemColors.WindowText;
			sb.PressedBackground.BorderColor = Color.Transparent;
			sb.PressedBackground.BorderThickness = 0;
			sb.PressedText.ForeColor = SystemColors.Window;

			sb.RegisterAsTemplate(this);
			return sb;
		}

		[TypeConverter(typeof(Renvaren.UIElements.Design.UINumericUpDownSpinButtonConverter)), DesignerSerializationVisibility(DesignerSerializationVisibility.Content), Category("Buttons")]
		public UISpinButton PlusButton
		{
			get
			{
				// Created on first access; creating a button changes the layout, so the cached
				// rectangles are marked stale.
				if (m_plusButton == null)
				{
					m_plusButton = CreateSpinButton();
					m_plusButton.AdornmentType = AdornmentType.UpArrow;
					m_plusButton.SpinChanged += OnPlusButtonSpinChanged;
					m_plusButton.Invalidated += OnTemplateInvalidated;
					m_plusButtonRect.X = InvalidPosition;
				}
				return m_plusButton; 
			}
		}
		
		[Category("Buttons"), DesignerSerializationVisibility(DesignerSerializationVisibility.Content), TypeConverter(typeof(Renvaren.UIElements.Design.UINumericUpDownSpinButtonConverter))]
		public UISpinButton MinusButton
		{
			get
			{
				if (m_minusButton == null)
				{
					m_minusButton = CreateSpinButton();
					m_minusButton.AdornmentType = AdornmentType.DownArrow;
					m_minusButton.SpinChanged += OnMinusButtonSpinChanged;
					m_minusButton.Invalidated += OnTemplateInvalidated;
					// The stale marker lives in the plus rectangle, so creating the minus button
					// resets that same field.
					m_plusButtonRect.X = InvalidPosition;
				}
				return m_minusButton;
			}
		}

		[Category("Appearance")]
		public int UpDownBorderThickness
		{
			get { return m_innerLinesThickness; }
			set
			{
				if (m_innerLinesThickness != value)
				{
					m_innerLinesThickness = value;
					m_plusButtonRect.X = InvalidPosition;
					// The separator thickness is part of DesiredSize, so the auto size is reset.
					ResetAutoSizeValue();
					Invalidate();
				}
			}
		}

		/// <summary>
		/// Created on first access and seeded from the current Text, Enabled and ReadOnly state.
		/// Its Padding is zero because OnPaint applies this element's own padding to the text
		/// rectangle. Its key, focus and text events are routed to this element's handlers.
		/// </summary>
		UITextBox TextBox
		{
			get
			{
				if (m_textBox == null)
				{
					m_textBox = new UITextBox();
					m_textBox.SetTransparentBackground();
					m_textBox.UseParentsTextAppearance();
					m_textBox.TextSelectionMode = UITextBoxSelectionMode.Always;
					m_textBox.Text = Text;
					m_textBox.Enabled = Enabled;
					m_textBox.ReadOnly = ReadOnly;
					m_textBox.Padding = new Thickness(0);
					m_textBox.KeyDown += new KeyEventHandler(OnTextBoxKeyDown);
					m_textBox.KeyPress += new KeyPressEventHandler(OnTextBoxKeyPress);
					m_textBox.KeyUp += new KeyEventHandler(OnTextBoxKeyUp);
					m_textBox.GotFocus += new EventHandler(OnTextBoxGotFocus);
					m_textBox.LostFocus += new EventHandler(OnTextBoxLostFocus);
					m_textBox.TextChanged += new EventHandler(OnTextBoxTextChanged);
					m_textBox.Invalidated += OnTemplateInvalidated;
					m_textBox.RegisterAsTemplate(this);
				}
				return m_textBox;
			}
		}

		[DefaultValue(-1), Category("Data"), Description("Indicates the number of decimal places to display."), RefreshProperties(RefreshProperties.All)]
		public int DecimalPlaces
		{
			get { return m_decimalPlaces; }
			set
			{
				if (m_decimalPlaces != value)
				{
					// Widens the cached selection by the separator plus the new digits: with 3
					// cached characters and 2 decimal places it becomes 3 + 1 + 2 = 6.
					if (value > 0)
					{
						m_SelectionLength += 1 + value;
					}
					m_decimalPlaces = value;
					UpdateFormat();
				}
			}
		}

		[Description("Indicates the amount to increment or decrement on each button click."), DefaultValue(typeof(decimal), "1"), Category("Data")]
		public decimal Increment
		{
			get { return m_increment; }
			set
			{
				// Stored as given, with no range check; IncDecValue multiplies it by a power of
				// ten for each step.
				m_increment = value;
			}
		}

		[Category("Data"), Description("Indicates the maximum value for the numeric up-down control."), DefaultValue(typeof(decimal), "100")]
		public decimal Maximum
		{
			get { return m_maximum; }
			set
			{
				if (m_maximum != value)
				{
					// If the cached selection spans exactly the old maximum from position 0, it is
					// resized to the new maximum's length; changing 100 to 1000 turns 3 into 4.
					if (m_maximum.ToString().Length == m_SelectionLength && m_SelectionStart == 0)
					{
						m_SelectionLength = value.ToString().Length;
					}
					// Keeps Minimum <= Maximum by dragging the minimum down along with the new
					// maximum.
					if (value < m_minimum)
					{
						m_minimum = value;
					}
					m_maximum = value;
					// Value clamps the current value into the new range; when it moves, the text
					// follows and ValueChanged is raised.
					Value = Math.Max(m_minimum, Math.Min(m_value, m_maximum));
				}
			}
		}

		[Category("Data"), Description("Indicates the minimum value for the numeric up-down control."), DefaultValue(typeof(decimal), "0")]
		public decimal Minimum
		{
			get { return m_minimum; }
			set
			{
				if (m_minimum != value)
				{
					// Mirrors Maximum: a minimum above the current maximum pushes the maximum up.
					// With Maximum 100, setting Minimum to 150 makes both 150 and clamps Value to
					// 150.
					if (value > m_maximum)
					{
						m_maximum = value;
					}
					m_minimum = value;
					Value = Math.Max(m_minimum, Math.Min(m_value, m_maximum));
				}
			}
		}
		
		[Category("Data"), Description("Indicates whether the thousands separator will be inserted between every three decimal digits."), DefaultValue(false)]
		public bool ThousandsSeparator
		{
			get { return m_thousandsSeparator; }
			set
			{
				if (m_thousandsSeparator != value)
				{
					// Grouped text is wider, so the cached auto size is reset.
					ResetAutoSizeValue();
					m_thousandsSeparator = value;
					UpdateFormat();
				}
			}
		}

		[Category("Behavior"), Description("Indicates whether the edit box is read-only."), DefaultValue(false)]
		public bool ReadOnly
		{
			get { return m_readOnly; }
			set
			{
				if (m_readOnly != value)
				{
					m_readOnly = value;
					// Forwarded only if the text box exists; otherwise the TextBox getter copies
					// ReadOnly when it creates the box.
					if (m_textBox != null)
					{
						m_textBox.ReadOnly = value;
					}
				}
			}
		}

		[Description("Indicates whether the control will correct value while typing."), DefaultValue(false)]
		public bool AutoCorrectValue
		{
			get { return m_autoCorrectValue; }
			set
			{
				if (m_autoCorrectValue != value)
				{
					m_autoCorrectValue = value;
				}
			}
		}

		[Category("Buttons"), Description("Indicates whether the selected text will be hidden unless the user clicks into the control to edit it manually."), DefaultValue(true)]
		public bool AutoSelectOnPlusMinus
		{
			get { return m_autoSelectOnPlusMinus; }
			set
			{
				if (m_autoSelectOnPlusMinus != value)
				{
					m_autoSelectOnPlusMinus = value;
				}
			}
		}

		[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public int SelectionLength
		{
			// Refreshed from the text box when it exists, since the user can change the selection
			// there directly.
			get
			{
				if (m_textBox != null)
				{
					m_SelectionLength = m_textBox.SelectionLength;
				}
				return m_SelectionLength;
			}
			set
			{
				if (m_textBox != null)
				{
					// Changing the length can move the start inside the text box, so the cached
					// start is re-read afterwards.
					m_textBox.SelectionLength = value;
					m_SelectionStart = m_textBox.SelectionStart;
					m_textBox.ScrollToCaret();
				}
				else if (m_SelectionLength > 0 && m_SelectionLength + value > Text.Length)
				{
					m_SelectionLength = Text.Length - value;
				}
				m_SelectionLength = value;
			}
		}

		[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public int SelectionStart
		{
			get
			{
				// Refreshed from the text box when one exists; otherwise the cached value is
				// returned.
				if (m_textBox != null)
				{
					m_SelectionStart = m_textBox.SelectionStart;
				}
				return m_SelectionStart;
			}
			set
			{
				if (m_textBox != null)
				{
					// Setting the start can alter the selected length, so the cached length is
					// re-read from the box.
					m_textBox.SelectionStart = value;
					m_SelectionLength = m_textBox.SelectionLength;
					m_textBox.ScrollToCaret();
				}
				else if (m_SelectionLength > 0 && m_SelectionLength + value > Text.Length)
				{
					m_SelectionLength = Text.Length - value;
				}
				m_SelectionStart = value;
			}
		}

		[Category("Behavior"), Description("Indicates whether the up-down control can contain null value."), DefaultValue(false)]
		public bool AllowNoneValue
		{
			get { return m_allowNoneValue; }
			set
			{
				if (m_allowNoneValue != value)
				{
					m_allowNoneValue = value;
					// Turning the option off also clears the none state and redraws the text;
					// ValueChanged is not raised here.
					m_noneValue = m_allowNoneValue ? m_noneValue : false;
					UpdateText();
				}
			}
		}

		[Description("Specifies the text to display for null value."), DefaultValue("None"), Localizable(true), Category("Behavior")]
		public string NoneText
		{
			get { return m_noneText; }
			set
			{
				if (m_noneText != value)
				{
					m_noneText = value;
					UpdateText();
				}
			}
		}

		[Description("Auto update Value when the user input numbers."), DefaultValue(false), Category("Behavior")]
		public bool AutoUpdateValue
		{
			get { return m_autoUpdateValue; }
			set
			{
				if (m_autoUpdateValue != value)
				{
					m_autoUpdateValue = value;
				}
			}
		}

		[Category("Data"), Description("Indicates whether the value is null."), DefaultValue(false)]
		public bool NoneValue
		{
			get { return m_noneValue; }
			set
			{
				if (m_noneValue != value)
				{
					// A request for true is coerced to false unless AllowNoneValue is set.
					// ValueChanged is raised because switching between none and a number changes
					// what the control reports, although Value itself is untouched.
					m_noneValue = m_allowNoneValue ? value : false;
					UpdateText();
					OnValueChanged(EventArgs.Empty);
				}
			}
		}

		[DefaultValue(""), Category("Appearance"), Description("The display format.")]
		public string FormatString
		{
			get { return m_formatString; }
			set
			{
				if (m_formatString != value)
				{
					// The pattern applies only to the unfocused display and to DesiredSize.
					// Because the value is argument 0, "{0} kg" shows "5 kg" while the editor
					// shows the bare number.
					m_formatString = value;
					UpdateFormat();
				}
			}
		}

		[Category("Appearance"), Description("Indicates whether the numeric up-down should display its value in hexadecimal."), DefaultValue(false)]
		public bool Hexadecimal
		{
			get { return m_hexadecimal; }
			set
			{
				if (m_hexadecimal != value)
				{
					m_hexadecimal = value;
					// Hexadecimal text has a different width, so the auto size is reset before the
					// patterns are rebuilt.
					ResetAutoSizeValue();
					UpdateFormat();
				}
			}
		}

		[Category("Appearance"), Description("Indicates how the up-down control will position the up and down buttons relative to its edit box.")]
		public UpDownAlignment UpDownAlign
		{
			get { return m_upDownAlign; }
			set
			{
				if (m_upDownAlign != value)
				{
					m_upDownAlign = value;
					m_plusButtonRect.X = InvalidPosition;
					ResetAutoSizeValue();
					Invalidate();
				}
			}
		}
		
		/// <summary>
		/// Follows the designer's ShouldSerialize naming convention: the alignment is written only
		/// when it differs from Right.
		/// </summary>
		protected virtual bool ShouldSerializeUpDownAlign()
		{
			return (m_upDownAlign != UpDownAlignment.Right);
		}

		[Category("Appearance"), Description("Indicates how the up-down control will position the up and down buttons relative to self.")]
		public UpDownStyle UpDownStyle
		{
			get { return m_upDownStyle; }
			set
			{
				if (m_upDownStyle != value)
				{
					m_upDownStyle = value;
					// Keeps the current glyph family: plus/minus glyphs stay plus/minus and arrows
					// stay arrows, while the style decides which button shows which glyph. Only
					// the glyphs swap; PlusButton still increments.
					if (PlusButton.AdornmentType == AdornmentType.Plus || PlusButton.AdornmentType == AdornmentType.Minus)
					{
						this.PlusButton.AdornmentType = (m_upDownStyle == UpDownStyle.UpDown) ? AdornmentType.Plus : AdornmentType.Minus;
						this.MinusButton.AdornmentType = (m_upDownStyle == UpDownStyle.UpDown) ? AdornmentType.Minus : AdornmentType.Plus;
					}
					else
					{
						this.PlusButton.AdornmentType = (m_upDownStyle == UpDownStyle.UpDown) ? AdornmentType.UpArrow : AdornmentType.DownArrow;
						this.MinusButton.AdornmentType = (m_upDownStyle == UpDownStyle.UpDown) ? AdornmentType.DownArrow : AdornmentType.UpArrow;
					}

					m_plusButtonRect.X = InvalidPosition;
					Invalidate();
				}
			}
		}

		protected virtual bool ShouldSerializeUpDownStyle()
		{
			return (m_upDownStyle != UpDownStyle.UpDown);
		}


		[DefaultValue(typeof(decimal), "0"), Category("Data"), Bindable(true), Description("The current value of the numeric up-down control.")]
		public decimal Value
		{
			get
			{
				return m_value;
			}
			set
			{
				if (m_value != value)
				{
					m_value = value;
					ValidateValue();
					UpdateText();
					OnValueChanged(EventArgs.Empty);
				}
			}
		}

		[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public override string Text
		{
			get
			{
				// The display pattern is FormatString when set, otherwise the default built by
				// UpdateFormat.
				string fg = m_formatString == "" ? m_formatStringDefault : m_formatString;

				if (m_noneValue)
				{
					return m_noneText;
				}

				if (m_hexadecimal)
				{
					// Convert.ToInt64 rounds a decimal to the nearest integer, with halves going
					// to even, so 2.5 shows as "2"; values outside the long range throw
					// OverflowException.
					return String.Format(fg, Convert.ToInt64(m_value));
				}
				else
				{
					return String.Format(fg, m_value);
				}
			}
			// Assignments are discarded; the getter builds the string from Value, NoneValue and
			// the format fields.
			set
			{
			}
		}

		public override Renvaren.Drawing.Alignment TextAlignment
		{
			get
			{
				return base.TextAlignment;
			}
			set
			{
				// Forwarded to the text box only if it exists.
				if (base.TextAlignment != value)
				{
					base.TextAlignment = value;
					if (m_textBox != null)
					{
						this.TextBox.TextAlignment = value;
					}
				}
			}
		}

		[DefaultValue(12), Category("Appearance"), Description("Indicates the size of up and down buttons.")]
		public int UpDownWidth
		{
			get { return m_upDownWidth; }
			set
			{
				if (m_upDownWidth != value)
				{
					m_upDownWidth = value;
					// The ClipRoundedBounds flag follows whether the strip has a positive width.
					SetFlags(ElementInternalFlags.ClipRoundedBounds, (m_upDownWidth > 0));
					m_plusButtonRect.X = InvalidPosition;
					ResetAutoSizeValue();
					Invalidate();
				}
			}
		}

		/// <summary>
		/// Adds room for the spin strip for each alignment, then the wider of the formatted Minimum
		/// and Maximum texts, then borders and padding. Horizontal layouts add two button widths
		/// plus two separators, so Right with width 12 and thickness 1 adds 26 pixels. Up and Down
		/// add one row, VerticalSplit adds two, and None adds nothing. Measuring the extremes
		/// instead of the current value keeps the size stable as the value changes.
		/// </summary>
		public override Size DesiredSize
		{
			get
			{
				Size dsz = Size.Empty;
				switch (m_upDownAlign)
				{
					case UpDownAlignment.Right:
					case UpDownAlignment.Left:
					case UpDownAlignment.HorizontalSplit:
						dsz.Width += 2 * (m_upDownWidth + m_innerLinesThickness);
						break;
					case UpDownAlignment.Up:
					case UpDownAlignment.Down:
						dsz.Height += m_upDownWidth + m_innerLinesThickness;
						break;
					case UpDownAlignment.VerticalSplit:
						dsz.Height += 2 * (m_upDownWidth + m_innerLinesThickness);
						break;
				}
				// The measuring Graphics comes from the container and is disposed in the finally
				// block even if formatting throws.
				Graphics g = ElementContainer.CreateGraphics();
				try
				{
					Size minText = Size.Empty, maxText;
					if (m_noneValue)
					{
						maxText = MeasureString(g, m_noneText);
					}
					else
					{
						string fg = m_formatString == "" ? m_formatStringDefault : m_formatString;
						if (m_hexadecimal)
						{
							minText = MeasureString(g, String.Format(fg, Convert.ToInt64(Minimum)));
							maxText = MeasureString(g, String.Format(fg, Convert.ToInt64(Maximum)));
						}
						else
						{
							minText = MeasureString(g, String.Format(fg, Minimum));
							maxText = MeasureString(g, String.Format(fg, Maximum));
						}
					}
					// The height comes only from the maximum's text; with NoneValue set only the
					// none text is measured and minText stays empty.
					dsz.Height += maxText.Height;
					dsz.Width += minText.Width > maxText.Width ? minText.Width : maxText.Width;
				}
				finally
				{
					if (g != null)((IDisposable)g).Dispose();
				}

				dsz.Width += 2 * BorderOffset + Padding.Horizontal;
				dsz.Height += 2 * BorderOffset + Padding.Vertical;

				return dsz;
			}
		}

		/// <summary>
		/// Fallback size used before any layout or theme size applies.
		/// </summary>
		protected internal override Size DefaultSize
		{
			get { return new Size(60, 23); }
		}

		/// <summary>
		/// Children that already exist are registered again after a parent change; children not yet
		/// created register themselves when their getters create them.
		/// </summary>
		protected override void OnParentChanged(EventArgs e)
		{
			if (m_plusButton != null) m_plusButton.RegisterAsTemplate(this);
			if (m_minusButton != null) m_minusButton.RegisterAsTemplate(this);
			if (m_textBox != null) m_textBox.RegisterAsTemplate(this);
			base.OnParentChanged(e);
		}

		/// <summary>
		/// Propagates the enabled state to every existing child while their invalidation echoes are
		/// muted.
		/// </summary>
		protected internal override void OnEnabledChanged()
		{
			bool enabled = Enabled;
			m_suspendTemplateInvalidate = true;
			if (m_plusButton != null) m_plusButton.Enabled = enabled;
			if (m_minusButton != null) m_minusButton.Enabled = enabled;
			if (m_textBox != null) m_textBox.Enabled = enabled;
			m_suspendTemplateInvalidate = false;
			base.OnEnabledChanged();
		}

		/// <summary>
		/// Draws the buttons during the background pass, after the base background. p combines the
		/// element's Bounds location with the content offset. Reading ContentRectangle here also
		/// recomputes stale rectangles before they are used. Rectangles of zero size, as with None
		/// alignment, skip drawing.
		/// </summary>
		protected internal override void OnPaintBackground(UIPaintEventArgs e, Point org)
		{
			ActualDrawObjects.m_flags |= Renvaren.UIElements.Internals.DrawObjects.Flags.PaintedBackground;
			base.OnPaintBackground(e, org);

			UISpinButton btn;
			Point pos;

			Point p = this.Bounds.Location;
			pos = ContentRectangle.Location;
			p.Offset(pos.X, pos.Y);

			if (m_plusButtonRect.Width > 0 && m_plusButtonRect.Height > 0)
			{
				btn = PlusButton;
				if (btn != null)
				{
					btn.SetPosition(m_plusButtonRect.Location, m_plusButtonRect.Size);
					pos = m_plusButtonRect.Location;
					pos.Offset(p.X, p.Y);
					btn.DrawElement(e, pos);
				}
			}

			if (m_minusButtonRect.Width > 0 && m_minusButtonRect.Height > 0)
			{
				btn = MinusButton;
				if (btn != null)
				{
					btn.SetPosition(m_minusButtonRect.Location, m_minusButtonRect.Size);
					pos = m_minusButtonRect.Location;
					pos.Offset(p.X, p.Y);
					btn.DrawElement(e, pos);
				}
			}
		}

		/// <summary>
		/// Draws the text box inside its cached rectangle shrunk by Padding: with padding 3,2,3,2 a
		/// 52x18 rectangle becomes 46x14 shifted by (3,2). The separator lines are then painted in
		/// the inner border colour.
		/// </summary>
		protected override void OnPaint(UIPaintEventArgs e, Rectangle rect)
		{
			Point org = rect.Location;

			if (TextBox != null)
			{
				Rectangle textRect = m_textBoxRect;
				textRect.Offset(Padding.Left, Padding.Top);
				textRect.Width -= Padding.Horizontal;
				textRect.Height -= Padding.Vertical;

				TextBox.SetPosition(textRect.Location, textRect.Size);
				textRect.Offset(org.X, org.Y);
				TextBox.DrawElement(e, textRect.Location);
			}

			// Lines are painted only for a fully opaque border colour of the current state;
			// PositionControls likewise reserves line space only for an opaque BorderColor.
			if (m_upDownAlign != UpDownAlignment.None && m_innerLinesThickness > 0 && m_upDownWidth > 0)
			{
				Color borderColor = State == ElementState.Disabled ? DisabledBackground.BorderColor : State == ElementState.Focused ? FocusedBackground.BorderColor : BorderColor;
				if (borderColor.A == 255)
				{
					Rectangle r = m_textBoxRect;
					if (m_innerLinesBrush == null)
					{
						m_innerLinesBrush = new SolidBrush(borderColor);
					}
					else
					{
						m_innerLinesBrush.Color = borderColor;
					}
					int x;
					r.Offset(org.X, org.Y);
					switch (m_upDownAlign)
					{
						// One line at the text's right edge and one after the plus button. With a
						// text edge at 52, width 12 and thickness 1, lines fall at 52 and 65,
						// around the plus button at 53 and before the minus button at 66.
						case UpDownAlignment.Right:
							x = r.Right;
							e.Graphics.FillRectangle(m_innerLinesBrush, x, r.Top, m_innerLinesThickness, r.Height);
							x += m_upDownWidth + m_innerLinesThickness;
							e.Graphics.FillRectangle(m_innerLinesBrush, x, r.Top, m_innerLinesThickness, r.Height);
							break;
						case UpDownAlignment.Left:
							x = org.X + m_upDownWidth;
							e.Graphics.FillRectangle(m_innerLinesBrush, x, r.Top, m_innerLinesThickness, r.Height);
							x += m_upDownWidth + m_innerLinesThickness;
							e.Graphics.FillRectangle(m_innerLinesBrush, x, r.Top, m_innerLinesThickness, r.Height);
							break;
						case UpDownAlignment.HorizontalSplit:
							x = org.X + m_upDownWidth;
							e.Graphics.FillRectangle(m_innerLinesBrush, x, r.Top, m_innerLinesThickness, r.Height);
							x = r.Right;
							e.Graphics.FillRectangle(m_innerLinesBrush, x, r.Top, m_innerLinesThickness, r.Height);
							break;
						// A horizontal line under the strip and a vertical line centred in it,
						// which splits the strip into the two halves laid out by PositionControls.
						case UpDownAlignment.Up:
							{
								int y = org.Y + m_upDownWidth;
								e.Graphics.FillRectangle(m_innerLinesBrush, r.Left, y, r.Width, m_innerLinesThickness);
								x = org.X + (r.Width - m_innerLinesThickness) / 2;
								y = org.Y;
								e.Graphics.FillRectangle(m_innerLinesBrush, x, y, m_innerLinesThickness, m_upDownWidth);
							}
							break;
						case UpDownAlignment.Down:
							{
								int y = r.Bottom;
								e.Graphics.FillRectangle(m_innerLinesBrush, r.Left, y, r.Width, m_innerLinesThickness);
								x = org.X + (r.Width - m_innerLinesThickness) / 2;
								e.Graphics.FillRectangle(m_innerLinesBrush, x, r.Bottom, m_innerLinesThickness, m_upDownWidth + m_innerLinesThickness);
							}
							break;
						case UpDownAlignment.VerticalSplit:
							{
								int y = org.Y + m_upDownWidth;
								e.Graphics.FillRectangle(m_innerLinesBrush, r.Left, y, r.Width, m_innerLinesThickness);
								y = r.Bottom;
								e.Graphics.FillRectangle(m_innerLinesBrush, r.Left, y, r.Width, m_innerLinesThickness);
							}
							break;
					}
				}
			}

			base.OnPaint(e, rect);
		}

		/// <summary>
		/// Returns the client area inset by BorderOffset on every side: an 80x20 element with
		/// offset 1 gives 78x18 at (1,1). When the layout is stale, PositionControls recomputes the
		/// child rectangles for that inner size during this call.
		/// </summary>
		public override Rectangle ContentRectangle
		{
			get
			{
				int border = BorderOffset;
				Size sz = Size;
				sz = new Size(sz.Width - 2 * border, sz.Height - 2 * border);
				Rectangle rect = new Rectangle(border, border, sz.Width, sz.Height);

				if (m_plusButtonRect.X == UINumericUpDown.InvalidPosition)
				{
					PositionControls(sz);
				}
				return rect;
			}
		}

		public override bool Focused
		{
			get
			{
				// Typing focus sits in the child text box, so focus on either the element or the
				// box counts.
				return base.Focused || (m_textBox == null ? false : m_textBox.Focused);
			}
		}

		/// <summary>
		/// Commits the editor text into Value or NoneValue without rewriting the editor, so the
		/// caret and partly typed input stay. A parse failure also leaves the text in place,
		/// because UpdateText is muted.
		/// </summary>
		public void UpdateValue()
		{
			m_disableUpdateText = true;
			ParseText(false, true);
			Invalidate();			
			m_disableUpdateText = false;
		}

		/// <summary>
		/// Clamps the field directly instead of through the Value setter, so there is no re-entry
		/// and no second ValueChanged.
		/// </summary>
		private void ValidateValue()
		{
			if (m_value < m_minimum)
			{
				m_value = m_minimum;
			}
			
			if (Value > m_maximum)
			{
				m_value = m_maximum;
			}
		}

		/// <summary>
		/// Builds the pattern from the settings. Hexadecimal gives "{0:X}". Two decimal places with
		/// separators give "{0:#,0.00}", so 1234.5 shows "1,234.50". A negative count with
		/// separators gives up to ten optional fraction digits. The first brace pair of the default
		/// pattern is then replaced; starting from "{0}", the default becomes exactly m_format.
		/// </summary>
		private void UpdateFormat()
		{
			int i;
			if (m_hexadecimal)
			{
				m_format = "{0:X}";
			}
			else
			{
				if (m_decimalPlaces < 0)
				{
					if (m_thousandsSeparator)
					{
						m_format = "{0:#,0.##########}";
					}
					else
					{
						m_format = "{0}";
					}
				}
				else
				{
					if (m_thousandsSeparator)
					{
						m_format = "{0:#,0.";
					}
					else
					{
						m_format = "{0:0.";
					}
					for (i = 0; i < m_decimalPlaces; i++)
					{
						m_format += "0";
					}
					m_format += "}";
				}
			}
			int indOpened = m_formatStringDefault.IndexOf('{');
			if (indOpened < 0) indOpened = 0;
			int indClosed = m_formatStringDefault.IndexOf('}');
			if (indClosed < 0) indClosed = m_formatStringDefault.Length - 1;
			m_formatStringDefault = m_formatStringDefault.Remove(indOpened, indClosed - indOpened + 1);
			m_formatStringDefault = m_formatStringDefault.Insert(indOpened, m_format);
			UpdateText();
		}

		/// <summary>
		/// While focused, the editor gets the bare m_format text, without FormatString decoration,
		/// so what the user edits can be parsed back. Unfocused, it shows Text. The cached
		/// selection is reapplied afterwards, which keeps the number selected after spins. It does
		/// nothing while muted or before the box exists.
		/// </summary>
		private void UpdateText()
		{
			if (m_disableUpdateText) return;
			if (m_textBox == null)
			{
				return;				
			}
			if (Focused)
			{
				if (m_noneValue)
				{
					m_textBox.Text = m_noneText;
				}
				else if (m_hexadecimal)
				{
					m_textBox.Text = String.Format(m_format, Convert.ToInt64(m_value));
				}
				else
				{
					m_textBox.Text = String.Format(m_format, m_value);
				}
			}
			else
			{
				m_textBox.Text = Text;
			}
			if (m_autoSelectOnPlusMinus)
			{
				m_textBox.SelectionStart = m_SelectionStart;
				m_textBox.SelectionLength = m_SelectionLength;
			}
			Invalidate();
		}

		/// <summary>
		/// bValueChange is true when called before a spin step, and allowNull permits entering the
		/// none state. Empty text or the none text becomes none only if allowed, and for a spin
		/// step only if the text is empty; otherwise the none state is cleared and Value keeps its
		/// old number. Any other text has its spaces stripped and is parsed, so "1 234" becomes
		/// 1234 and hex "FF" becomes 255. Value then clamps it into range.
		/// </summary>
		private void ParseText(bool bValueChange, bool allowNull)
		{
			try
			{
				bool empty = m_textBox.Text == "";
				if (AllowNoneValue && (empty || m_textBox.Text == m_noneText))
				{
					if (allowNull)
					{
						if (!bValueChange || empty)
						{
							NoneValue = true;
							return;
						}
					}
					NoneValue = false;
				}
				else
				{
					if (m_hexadecimal)
					{
						Value = long.Parse(m_textBox.Text.Replace(" ", ""), NumberStyles.HexNumber);
					}
					else
					{
						Value = decimal.Parse(m_textBox.Text.Replace(" ", ""));
					}
					NoneValue = false;
				}
			}
			catch
			{
				NoneValue = false;
				UpdateText();
			}
		}

		/// <summary>
		/// A resize invalidates the cached child rectangles; the next ContentRectangle read
		/// recomputes them.
		/// </summary>
		protected override void OnResize(Size newCtrlSize)
		{
			base.OnResize(newCtrlSize);
			m_plusButtonRect.X = InvalidPosition;
		}

		/// <summary>
		/// Layout changes and completed layout passes mark the cached rectangles stale in the same
		/// way.
		/// </summary>
		protected override void OnLayoutChanged(EventArgs arg)
		{
			m_plusButtonRect.X = InvalidPosition;
			base.OnLayoutChanged(arg);
		}

		protected internal override void OnLayoutUpdated()
		{
			m_plusButtonRect.X = InvalidPosition;
			base.OnLayoutUpdated();
		}

		/// <summary>
		/// Passes the reset flags on to each child that exists before the base handling.
		/// </summary>
		internal override void ResetChildrenDrawObject(Renvaren.UIElements.Internals.DrawObjects.Flags flags)
		{
			if (m_plusButton != null)
			{
				m_plusButton.ResetActualDrawObjects(flags);

			}
			if (m_minusButton != null)
			{
				m_minusButton.ResetActualDrawObjects(flags);
			}
			if (m_textBox != null)
			{
				m_textBox.ResetActualDrawObjects(flags);
			}

			base.ResetChildrenDrawObject(flags);
		}

		protected override void OnForegroundChanged(object sender, UITextEventArgs e)
		{
			m_suspendTemplateInvalidate = true;
			// When the text colour changes, the disabled colour of this element is copied to the
			// text box while its invalidation echo is muted.
			if ((e.Property & TextProperty.ForeColor) == TextProperty.ForeColor)
			{
				if (m_textBox != null)
				{
					m_textBox.DisabledText.ForeColor = this.DisabledText.ForeColor;
				}
			}
			m_suspendTemplateInvalidate = false;
			base.OnForegroundChanged(sender, e);
		}

		protected override void OnBackgroundChanged(object sender, UIBrushEventArgs e)
		{
			// Border thickness changes BorderOffset and so the content area, which invalidates the
			// cached layout.
			if ((e.Property & BrushProperty.BorderThickness) == BrushProperty.BorderThickness)
			{
				m_plusButtonRect.X = InvalidPosition;
			}
			base.OnBackgroundChanged(sender, e);
		}

		void PositionControls(Size sz)
		{
			m_suspendTemplateInvalidate = true;
			int border = 0;
			int lineThickness = m_innerLinesThickness > 0 && BorderColor.A == 255 ? m_innerLinesThickness : 0;

			switch (m_upDownAlign)
			{
				case UpDownAlignment.Right:
					{
						m_textBoxRect = new Rectangle(border, border, sz.Width - 2 * (border + m_upDownWidth + lineThickness), sz.Height - 2 * border);
						m_plusButtonRect = new Rectangle(m_textBoxRect.Right + lineThickness, m_textBoxRect.Top, m_upDownWidth, m_textBoxRect.Height);
						m_minusButtonRect = new Rectangle(m_textBoxRect.Right + m_upDownWidth + 2 * lineThickness, m_textBoxRect.Top, m_upDownWidth, m_textBoxRect.Height);
					}
					break;
				case UpDownAlignment.Left:
					{
						m_textBoxRect = new Rectangle(border + 2 * (m_upDownWidth + lineThickness), border, sz.Width - 2 * (border + m_upDownWidth), sz.Height - 2 * border);
						m_plusButtonRect = new Rectangle(border, m_textBoxRect.Top, m_upDownWidth, m_textBoxRect.Height);
						m_minusButtonRect = new Rectangle(border + m_upDownWidth + lineThickness, m_textBoxRect.Top, m_upDownWidth, m_textBoxRect.Height);
					}
					break;
				case UpDownAlignment.HorizontalSplit:
					{
						int x = m_upDownWidth + lineThickness;
						m_textBoxRect = new Rectangle(border + x, border, sz.Width - 2 * (x + border), sz.Height - 2 * border);
						m_plusButtonRect = new Rectangle(border, m_textBoxRect.Top, m_upDownWidth, m_textBoxRect.Height);
						m_minusButtonRect = new Rectangle(m_textBoxRect.Right + lineThickness, m_textBoxRect.Top, m_upDownWidth, m_textBoxRect.Height);
					}
					break;
				case UpDownAlignment.Up:
					{
						m_textBoxRect = new Rectangle(border, border + m_upDownWidth + lineThickness, sz.Width - 2 * border, sz.Height - 2 * border - m_upDownWidth);
						// Up and Down halve the text width, less one line, for the two buttons;
						// the minus half is widened by one pixel when the line thickness is even
						// and is anchored to the right edge.
						int upDownSubWidth = (m_textBoxRect.Width - lineThickness) / 2;
						m_plusButtonRect = new Rectangle(m_textBoxRect.Left, border, upDownSubWidth, m_upDownWidth);
						upDownSubWidth += (lineThickness % 2 == 0) ? 1 : 0;
						m_minusButtonRect = new Rectangle(m_textBoxRect.Right - upDownSubWidth, border, upDownSubWidth, m_upDownWidth);
					}
					break;
				case UpDownAlignment.Down:
					{
						m_textBoxRect = new Rectangle(border, border, sz.Width - 2 * border, sz.Height - 2 * border - m_upDownWidth - lineThickness);
						int upDownSubWidth = (m_textBoxRect.Width - lineThickness) / 2;
						m_plusButtonRect = new Rectangle(m_textBoxRect.Left, m_textBoxRect.Bottom + lineThickness, upDownSubWidth, m_upDownWidth);
						upDownSubWidth += (lineThickness % 2 == 0) ? 1 : 0;
						m_minusButtonRect = new Rectangle(m_textBoxRect.Right - upDownSubWidth, m_textBoxRect.Bottom + lineThickness, upDownSubWidth, m_upDownWidth);
					}
					break;
				case UpDownAlignment.VerticalSplit:
					{
						int x = m_upDownWidth + lineThickness;
						m_textBoxRect = new Rectangle(border, border + x, sz.Width - 2 * border, sz.Height - 2 * (border + x));
						m_plusButtonRect = new Rectangle(m_textBoxRect.Left, border, m_textBoxRect.Width, m_upDownWidth);
						m_minusButtonRect = new Rectangle(m_textBoxRect.Left, m_textBoxRect.Bottom + lineThickness, m_textBoxRect.Width, m_upDownWidth);
					}
					break;
				case UpDownAlignment.None:
				default:
					{
						m_textBoxRect = new Rectangle(border, border, sz.Width - 2 * border, sz.Height - 2 * border);
						m_plusButtonRect = Rectangle.Empty;
						m_minusButtonRect = Rectangle.Empty;
					}
					break;
			}
			// The children's own layouts are cleared; their positions come from SetPosition in the
			// paint methods.
			PlusButton.Layout = ElementLayout.Empty;
			MinusButton.Layout = ElementLayout.Empty;
			TextBox.Layout = ElementLayout.Empty;
			m_suspendTemplateInvalidate = false;
		}

		void OnPlusButtonSpinChanged(object sender, UISpinChangedEventArgs e)
		{
			IncDecValue(true, e.IncreaseRate);
		}

		void OnMinusButtonSpinChanged(object sender, UISpinChangedEventArgs e)
		{
			IncDecValue(false, e.IncreaseRate);
		}

		/// <summary>
		/// Pending typed text is parsed first, without entering the none state, so the step starts
		/// from what is shown. The step is Increment times 10^(rate-1): rate 1 gives Increment and
		/// rate 3 gives 100 times it. Nothing happens at a bound, and the setter clamps an
		/// overshoot, so 95 plus 10 with Maximum 100 gives 100.
		/// </summary>
		void IncDecValue(bool inc, int incrementRate)
		{
			ParseText(true, false);
			try
			{
				if (inc && Value >= Maximum) return;
				if (!inc && Value <= Minimum) return;
				double pow = System.Math.Pow(10, incrementRate - 1);
				decimal dInc = m_increment * Convert.ToDecimal(pow);
				if (inc)
				{
					Value += dInc;
				}
				else
				{
					Value -= dInc;
				}
			}
			catch (OverflowException)
			{
				if (inc)
				{
					Value = Maximum;
				}
				else
				{
					Value = Minimum;
				}
			}
		}

		/// <summary>
		/// Hit-tests the cached rectangles in this element's coordinates and redirects the event to
		/// the child that was hit. Every hit also moves focus into the text box, so the editor
		/// switches to its unformatted text.
		/// </summary>
		protected internal override void OnMouseDown(UIMouseEventArgs e)
		{
			if (m_plusButtonRect.Contains(e.Location))
			{
				e.Set(PlusButton, true);
				FocusTextBox();
				PlusButton.OnMouseDown(e);
				return;
			}

			if (m_minusButtonRect.Contains(e.Location))
			{
				e.Set(MinusButton, true);
				FocusTextBox();
				MinusButton.OnMouseDown(e);
				return;
			}

			if (m_textBoxRect.Contains(e.Location))
			{
				e.Set(TextBox, true);
				TextBox.OnMouseDown(e);
				FocusTextBox();
				return;
			}

			base.OnMouseDown(e);
		}

		[Category("Action"), Description("Occurs when the value in the up-down control changes.")]
		public event EventHandler ValueChanged;

		/// <summary>
		/// Raises the event with EventArgs.Empty whatever argument was passed in.
		/// </summary>
		protected virtual void OnValueChanged(EventArgs e)
		{
			if (ValueChanged != null)
			{
				ValueChanged(this, EventArgs.Empty);
			}
		}

		/// <summary>
		/// Relays a child's invalidation as an invalidation of this element unless it is muted.
		/// </summary>
		void OnTemplateInvalidated(object sender, UIInvalidateEventArgs e)
		{
			if (m_suspendTemplateInvalidate) return;
			UIElement el = sender as UIElement;
			if (el != null)
			{
				Invalidate();
			}
		}

		/// <summary>
		/// Focuses the box only if it exists and is not already focused, then rewrites it, since
		/// UpdateText chooses the edit text once Focused is true.
		/// </summary>
		void FocusTextBox()
		{
			if (m_textBox != null && !m_textBox.Focused)
			{
				m_textBox.Focus();
				UpdateText();
			}
		}

		/// <summary>
		/// Forwards focus to the text box without calling the base; the base GotFocus is raised
		/// from OnTextBoxGotFocus instead.
		/// </summary>
		protected internal override void OnGotFocus()
		{
			FocusTextBox();
		}

		protected internal override void OnLostFocus()
		{
			// Runs only when neither the element nor the text box holds focus; the editor is
			// switched back to display text before the base notification.
			if (!Focused)
			{
				UpdateText();
				base.OnLostFocus();
			}
		}

		void OnTextBoxGotFocus(object sender, EventArgs e)
		{
			if (m_focusLost)
				base.OnGotFocus();
		}

		void OnTextBoxLostFocus(object sender, EventArgs e)
		{
			// Records whether focus left the whole control. If it did, button auto-repeat stops,
			// the typed text is committed with the none state allowed, and the lost-focus handling
			// follows.
			m_focusLost = !Focused;
			if (!Focused)
			{				
				PlusButton.Stop();
				MinusButton.Stop();
				ParseText(false, true);
				OnLostFocus();
			}
		}

		void OnTextBoxKeyDown(object sender, KeyEventArgs e)
		{
			// This key is dropped before OnKeyDown when DecimalPlaces is negative, so neither
			// KeyDown listeners nor the arrow handling see it.
			if (e.KeyValue == 190 && DecimalPlaces < 0) return;
			// KeyDown listeners run first and can stop the arrow stepping by setting Handled.
			OnKeyDown(e);
			if (e.Handled)
				return;

			// Arrow keys step by exactly one Increment (rate 1) and are marked handled.
			if (e.KeyCode == Keys.Up)
			{
				OnPlusButtonSpinChanged(this, new UISpinChangedEventArgs(1));
				e.Handled = true;
				return;
			}
			if (e.KeyCode == Keys.Down)
			{
				OnMinusButtonSpinChanged(this, new UISpinChangedEventArgs(1));
				e.Handled = true;
				return;
			}			
		}

		void OnTextBoxKeyUp(object sender, KeyEventArgs e)
		{
			OnKeyUp(e);
		}

		/// <summary>
		/// Filters characters after KeyPress listeners have had a chance to handle them. Digits
		/// always pass and hex letters only in hex mode. The culture's decimal separator passes
		/// only with positive DecimalPlaces and when no separator is present, unless the whole text
		/// is selected and will be replaced. A minus sign passes only at position 0 outside hex
		/// mode. Spaces pass because parsing strips them. Enter commits and is consumed, and
		/// anything else is blocked.
		/// </summary>
		void OnTextBoxKeyPress(object sender, KeyPressEventArgs e)
		{
			OnKeyPress(e);
			if (e.Handled) return;
			string decimalSep = System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator;

			if (!(e.KeyChar >= '0' && e.KeyChar <= '9'))
			{
				if (m_hexadecimal && ((e.KeyChar >= 'a' && e.KeyChar <= 'f')
					|| (e.KeyChar >= 'A' && e.KeyChar <= 'F')))
				{
					//allow hexadecimal digits
				}
				else if (!m_hexadecimal && Convert.ToString(e.KeyChar) == decimalSep && m_decimalPlaces > 0)
				{
					if (m_textBox.SelectionLength == m_textBox.Text.Length)
					{
						//overide all
					}
					else if (m_textBox.Text.IndexOf(decimalSep) >= 0)
					{
						e.Handled = true;
					}
				}
				else if (!m_hexadecimal && e.KeyChar == '-' && m_textBox.SelectionStart == 0)
				{
					//allow negative numbers only in first chracter
				}
				else if (e.KeyChar == ' ')
				{
					//allow spaces
				}
				else if (e.KeyChar == '\b')
				{
					return;
				}
				else if (e.KeyChar == '\r')
				{
					ParseText(false, true);
					e.Handled = true;
					return;
				}
				else
				{
					e.Handled = true;
				}
			}
		}

		void OnTextBoxTextChanged(object sender, EventArgs e)
		{
			// Only edits made while focused are checked, so UpdateText rewrites while unfocused
			// skip the range test.
			if (Focused)
			{
				if (AutoCorrectValue && OutOfRange())
				{
					// Reverts to the last accepted text and puts the caret one left of its
					// position. Typing 5 after "10" with Maximum 100 gives "105", which reverts to
					// "10" with the caret at 2.
					int cursorPosition = m_textBox.SelectionStart - 1;
					m_textBox.Text = m_oldValue;
					m_textBox.SelectionStart = cursorPosition;
				}
				else
				{
					m_oldValue = m_textBox.Text;
				}
				if (AutoUpdateValue)
				{
					UpdateValue();
				}
			}
			// TextChanged is raised for every change, including reverts.
			base.OnTextChanged(e);
		}

		/// <summary>
		/// Empty text counts as 0, so with Minimum 1 an empty box is out of range. Text that
		/// doesn't parse is not out of range, which leaves partial input such as "-" alone. Parsed
		/// values are checked against both bounds inclusively.
		/// </summary>
		bool OutOfRange()
		{
			decimal result = 0;
			if (m_textBox.Text != "" && !decimal.TryParse(m_textBox.Text.Replace(" ", ""), out result))
			{
				return false;
			}
			if (m_minimum<=result && result<=m_maximum)
			{
				return false;
			}
			return true;
		}

		internal override void SetAppearanceStyle(UIElementAppearance p, UIThemeStyle colors)
		{
			// Each existing child takes the theme colours, and the pressed button text uses the
			// theme's window text colour.
			if (m_plusButton != null)
			{
				m_plusButton.SetAppearanceStyle(colors);
				m_plusButton.m_baseAppearance.SetForeColor(ElementState.Pressed, colors.WindowText);
			}
			if (m_minusButton != null)
			{
				m_minusButton.SetAppearanceStyle(colors);
				m_minusButton.m_baseAppearance.SetForeColor(ElementState.Pressed, colors.WindowText);
			}
			if (m_textBox != null)
			{
				m_textBox.SetAppearanceStyle(colors);
			}
			p.SetWindowApparence(colors, -1, true);
		}

		/// <summary>
		/// The style's corner radius is applied only when non-negative; the text alignment, padding
		/// and layout size are set to middle-left, 3,2,3,2 and 80x20.
		/// </summary>
		internal override void SetDefaultAppearance(UIElementAppearance p, Renvaren.UIElements.Themes.UIStyle style)
		{
			p.SetWindowApparence(style.Colors, 1, true);
			if (style.Colors.RoundCornerRadius >= 0)
			{
				m_roundedCornerRadius = (short)style.Colors.RoundCornerRadius;
			}
			TextAlignment = Renvaren.Drawing.Alignment.MiddleLeft;

			this.Padding = new Thickness(3, 2, 3, 2);
			m_layout.Size = new Size(80, 20);
		}
	}
}
