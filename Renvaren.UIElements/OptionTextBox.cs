using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace Renvaren.UIElements
{
	/// <summary>
	/// A <see cref="UITextBox"/> as <see cref="UIOptionView"/> right element.
	/// </summary>
	/// <example>
	/// This sample creates an UIOptionView with title in the first element and
	/// an OptionTextBox and adds it to an existing <see cref="UIOptionView"/>
	/// using this code:
	///	<code>
	///		OptionView view = new OptionView();
	///		view.SetBounds(x, y, width, height);
	///		view.LeftText = "Name";
	///		view.LeftIcon = iconResource;
	///		
	///		OptionTextBox textBox = new OptionTextBox();
	///		textBox.BackColor = Color.White;
	///		textBox.Title = title;
	///		
	///		view.RightControl = textBox;
	/// </code>
	/// </example>
	public class OptionTextBox : OptionLabel
	{
		#region Members

		#endregion //Members

		#region Initializing

		///
		/// <summary>
		/// Initializes a new instance of the OptionTextBox class.
		/// </summary>
		/// 
		public OptionTextBox()
		{
		}

		#endregion //Initializing

		#region Properties

		#region EditMode
		///
		/// <summary>
		/// Gets or sets if TextBox with title will be edited.
		///  If set to true, displays UITextBox for editing title text.
		/// </summary>
		/// <value>
		/// A <see cref="Boolean"/> value that indicates, if this instance is in edit mode.
		/// The default value is false.
		/// </value>
		/// <seealso cref="UIOptionView.SelectedIndex"/>
		/// <seealso cref="OptionLabel.Text"/>
		/// 
		public bool EditMode
		{
			get
			{
				return ((this.m_flags & InternalOptionItemFlags.EditMode) == InternalOptionItemFlags.EditMode);
			}
			set
			{
				if (this.EditMode != value)
				{
					// RightControl is assumed to be the UITextBox made by OnCreateElement; any
					// other element makes this cast throw.
					UITextBox tb = (UITextBox)this.RightControl;
					// A disabled item never enters edit mode; the request falls through to the
					// leave branch.
					if (value && this.Enabled)
					{
						this.m_flags = this.m_flags | InternalOptionItemFlags.EditMode;
						// Clearing the Template flag turns the text box from a drawing template
						// into a live child before it is shown.
						tb.SetFlags(ElementInternalFlags.Template, false);
						tb.Text = m_title;
						// The caret goes to the end of the copied title.
						tb.SelectionStart = tb.Text.Length;
						tb.Multiline = this.WrapText;
						tb.Visible = true;
						tb.Focus();
					}
					else
					{
						this.m_flags = this.m_flags & ~InternalOptionItemFlags.EditMode;

						// The text is committed only when the box was actually shown, so leaving
						// edit mode twice does nothing.
						if (tb.ElementIsVisible)
						{
							this.Text = tb.Text;
							tb.SetFlags(ElementInternalFlags.Template, true);
							tb.Visible = false;
							tb.Parent.Focus();
							if ((m_flags & InternalOptionItemFlags.RecalculateAutoSize) != 0)
							{
								UIOptionView view = (UIOptionView)tb.Parent;
								if (view != null)
								{
									if (view.RecalculateAutoSizes(this))
										this.m_flags |= InternalOptionItemFlags.SelectedLayoutChanged;
									// Returning here skips Invalidate, leaving the view's
									// auto-size recalculation to repaint.
									return;
								}
							}
						}
					}
					Invalidate();
				}
			}
		}

		///
		/// <summary>
		/// Gets or sets a Char value to use as the PasswordChar.
		/// </summary>
		/// <value>
		/// A <see cref="Char"/> value that represents PasswordChar.
		/// The default value is "0".
		/// </value>
		/// <seealso cref="UITextBox.PasswordChar"/>
		/// 
		[Category("Behavior")]
		[Description("Indicates the character to display for password input.")]
		[DefaultValue((Char)0)]
		public char PasswordChar
		{
			get
			{
				UITextBox tb = (UITextBox)this.RightControl;
				return tb.PasswordChar;
			}
			set
			{
				UITextBox tb = (UITextBox)this.RightControl;
				tb.PasswordChar = value;
				Invalidate();
			}
		}
		#endregion EditMode

		internal override string DisplayText
		{
			get
			{
				UITextBox tb = (UITextBox)this.RightControl;
				if (tb != null)
				{
					// Reading the display text also pulls the text box value back into m_title.
					m_title = tb.Text;
					// A password always shows as six mask characters, whatever the real length, so
					// its length is hidden.
					if (tb.PasswordChar != '\0' && !String.IsNullOrEmpty(this.m_title))
						return new string(tb.PasswordChar, 6);
				}
				return this.m_title;
			}
		}

		#region Text
		///
		/// <summary>
		/// Gets or sets the title of this <see cref="OptionLabel"/>.
		/// </summary>
		/// <value>
		/// A <see cref="String"/> that represents the title of this OptionLabel.
		/// </value>
		public override string Text
		{
			get
			{
				UITextBox tb = (UITextBox)this.RightControl;
				if (tb != null)
				{
					m_title = tb.Text;
				}
				return m_title ?? string.Empty;
			}

			set
			{
				m_title = value;
				UITextBox tb = (UITextBox)this.RightControl;
				if (tb != null)
					tb.Text = value;
				if ((m_flags & InternalOptionItemFlags.RecalculateAutoSize) != 0)
					this.RefreshAutoHeight();
				else
					this.Invalidate();
			}
		}
		#endregion Text

		#region TextBoxElement
		///
		/// <summary>
		/// Gets the <see cref="UITextBox"/> of this instance, used for editing.
		/// </summary>
		/// <value>
		/// A <see cref="UITextBox"/> value that represents the element for editing the title text.
		/// </value>
		public UITextBox TextBoxElement
		{
			get
			{
				return (UITextBox)this.RightControl;
			}
		}
		#endregion TextBoxElement

		#region DefaultText
		///
		/// <summary>
		/// Gets or sets the DefaultText.
		/// </summary>
		/// <value>
		/// A <see cref="String"/> value that represents the DefaultText.
		/// </value>
		/// <seealso cref="UITextBox.DefaultText"/>
		public string DefaultText
		{
			get
			{
				UITextBox tb = (UITextBox)this.RightControl;
				if (tb != null)
					return tb.DefaultText;
				return null;
			}
			set
			{
				UITextBox tb = (UITextBox)this.RightControl;
				if (tb != null)
					tb.DefaultText = value;
			}
		}
		#endregion DefaultText
		#endregion //Properties

		#region Methods

		protected override UIElement OnCreateElement() 
		{
			UITextBox textBox = new UITextBox();
			textBox.Visible = false;
			textBox.BorderThickness = 0;
			textBox.Padding = new Thickness(2,0);
			textBox.BackColor = Color.Transparent;
			textBox.DefaultTextColor = Color.DarkGray;

			UIBrush border = textBox.FocusedBackground;
			border.BorderThickness = 1;
			border.BackColor = Color.White;
			border.BorderColor = Color.DarkGray;
			textBox.Multiline = false;
			textBox.EnableScroll = false;
			// With no font and a transparent fore color the box inherits the font and is invisible
			// while used as a template.
			textBox.Font = null;
			textBox.ForeColor = Color.Transparent;
			
			int b = textBox.BorderThickness;
			Thickness p = textBox.Padding;
			// Negative margins of border plus padding make the text in the box line up with the
			// text drawn when the item is not being edited.
			Thickness th = new Thickness(-(b + p.Left), -(b + p.Top),
				-(b + p.Right), -(b + p.Bottom));
			textBox.Layout = new ElementLayout(HAlignment.Stretch, VAlignment.Stretch, th, Size.Empty);
			return textBox;
		}

		///
		///<summary>
		///Activate the title control.
		///</summary>
		///<param name="bSelected">
		///True if called at <see cref="OptionLabel"/> selection.
		///</param>
		///
		protected internal override void OnSelectionChanged(bool bSelected)
		{
			this.EditMode = bSelected;
		}

		///
		///<summary>
		///Draws Right side of this OptionTextBox.
		///</summary>
		///<param name="e">
		///A <see cref="UIPaintEventArgs"/> that contains the event data.
		///</param>
		///<param name="rect">
		///The Rectangle to draw in.
		///</param>
		///<param name="pos">
		///The position to draw in.
		///</param>
		///
		protected internal override void DrawRightControl(UIPaintEventArgs e, Rectangle rect, Point pos)
		{
			// Outside edit mode the text box is drawn only to show DefaultText over an empty
			// value.
			if (this.EditMode ||
				(String.IsNullOrEmpty(this.Text) && !String.IsNullOrEmpty(this.DefaultText)))
				base.DrawRightControl(e, rect, pos);
		}

		#endregion //Methods
	}
}
