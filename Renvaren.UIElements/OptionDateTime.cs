using System;
using System.Drawing;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Globalization;
using System.Windows.Forms;

using Renvaren.UIElements.Design;

namespace Renvaren.UIElements
{
	[Designer(typeof(OptionPageDesigner))]
	public class OptionDateTime : OptionBasePage
	{
		#region private members

		private UIDateTimeForm _DateTimeForm = null;

		private DateTime _DateTime = DateTime.Now;
		private System.Globalization.DateTimeFormatInfo _DateTimeFormat = System.Globalization.DateTimeFormatInfo.CurrentInfo;
		private string m_customFormat = String.Empty;
		private DateTimePickerFormat m_format = DateTimePickerFormat.Long;

		private UIOptionView m_optionView;
		#endregion

		#region constructors

		/// <summary>
		/// Initializes a new instance of the <see cref="OptionDateTime"/> class.
		/// </summary>
		public OptionDateTime()
			: base(null)
		{
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="OptionDateTime"/> class.
		/// </summary>
		/// <param name="title"></param>
		public OptionDateTime(string title)
			: base(title)
		{
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="OptionDateTime"/> class.
		/// </summary>
		/// <param name="type"></param>
		/// <param name="title"></param>
		/// <param name="subtitle"></param>
		public OptionDateTime(OptionLabelType type, string title, string subtitle) :
			base(type, title, subtitle)
		{
		}

		#endregion

		/// <summary>
		/// Disposes the <see cref="OptionDateTime"/> instance
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if (disposing && _DateTimeForm != null)
			{
				_DateTimeForm.Dispose();
				_DateTimeForm = null;
			}
			base.Dispose(disposing);
		}

		#region public properties

		/// <summary>
		/// Overrides the <see cref="OptionBasePage.Text"/> property.
		/// </summary>
		[Browsable(false), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)]
		public override string Text
		{
			get
			{
				// The text always mirrors the formatted value, so the inherited Text setter does
				// not change what is displayed.
				return this.ToString();
			}
			set
			{
				base.Text = value;
			}
		}

		internal override string DisplayText
		{
			get
			{
				return this.ToString();
			}
		}

		/// <summary>
		/// Gets or sets the selected date and time value.
		/// </summary>
		[Description(""), Category("Appearance")]
		public DateTime Value
		{
			get { return _DateTime; }
			set
			{
				// Invalidation only happens on a real change, so repaints are avoided when the
				// value is set to itself.
				if (_DateTime != value)
				{
					_DateTime = value;
					this.Invalidate();
				}
			}
		}

		/// <summary>
		/// Gets or sets the current format information used by the value.
		/// </summary>
		[Browsable(false),
		DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)]
		public DateTimeFormatInfo DateTimeFormatInfo
		{
			get { return _DateTimeFormat; }
			set
			{
				_DateTimeFormat = value;
				// The format info is forwarded to an already created form; a form created later
				// does not receive it here.
				if (this.DateTimeForm != null)
					this.DateTimeForm.DateTimeFormatInfo = value;
			}
		}

		/// <summary>
		/// Gets or sets the format to display time or date in the <see cref="OptionDateTime">date time picker</see> element.
		/// </summary>
		[Description("Determines whether dates and times are displayed using standard or custom formatting."), Category("Appearance")]
		public DateTimePickerFormat Format
		{
			get
			{
				return this.m_format;
			}
			set
			{
				if (this.m_format != value)
				{
					DateTimePickerFormat oldFormat = this.m_format;
					this.m_format = value;
					this.Invalidate();
					UIDateTimeForm f = this.DateTimeForm;
					// The form only follows if it still had the old format, so a format set on the
					// form directly is kept.
					if (f != null && oldFormat == f.Format)
					{
						f.Format = this.m_format;
					}
				}
			}
		}

		/// <summary>
		/// Gets or sets the custom format string used to format the date and/or time displayed in the <see cref="OptionDateTime">date time picker</see> element.
		/// </summary>
		[DefaultValue(""), Description("The custom format string used to format the date and/or time displayed in the option item."),
		Localizable(true), Category("Appearance")]
		public string CustomFormat
		{
			get
			{
				return this.m_customFormat;
			}
			set
			{
				// Assigning even the same string switches Format to Custom if it was not already
				// Custom.
				if (value != this.m_customFormat || this.m_format != DateTimePickerFormat.Custom)
				{
					string oldFormat = this.m_customFormat;
					this.m_customFormat = value;

					// Clearing the custom string while in Custom mode falls back to Long.
					if (string.IsNullOrEmpty(this.m_customFormat) && this.m_format == DateTimePickerFormat.Custom)
						this.m_format = DateTimePickerFormat.Long;
					else
						this.m_format = DateTimePickerFormat.Custom;

					this.Invalidate();
					if (this.m_format == DateTimePickerFormat.Custom)
					{
						UIDateTimeForm f = this.DateTimeForm;
						if (f != null && String.Compare(oldFormat, f.CustomFormat) == 0)
						{
							f.CustomFormat = this.m_customFormat;
						}
					}
				}
			}
		}
		#endregion

		#region public methods

		/// <summary>
		/// Overrides to return a string representation text of the selected <see cref="DateTime"/>.
		/// </summary>
		/// <returns></returns>
		public override string ToString()
		{
			switch (this.Format)
			{
				case DateTimePickerFormat.Long:
					return this._DateTime.ToLongDateString();
				case DateTimePickerFormat.Short:
					return this._DateTime.ToShortDateString();
				case DateTimePickerFormat.Time:
					return this._DateTime.ToShortTimeString();
				case DateTimePickerFormat.Custom:
					// Only the custom format uses DateTimeFormatInfo; the other cases use the
					// current culture.
					return this._DateTime.ToString(m_customFormat, this.DateTimeFormatInfo);
			}
			return String.Empty;
		}

		#endregion

		#region private methods

		private UIDateTimeForm DateTimeForm
		{
			get { return this._DateTimeForm; }
		}

		#endregion

		#region row methods
		protected internal override UIBaseForm GetForm(Renvaren.UIElements.UIOptionView view)
		{
			// The form is created lazily once and reused; it is released in Dispose.
			if(_DateTimeForm == null)
			{
				_DateTimeForm = new UIDateTimeForm();
				_DateTimeForm.Visible = false;
				_DateTimeForm.Format = this.Format;
				_DateTimeForm.CustomFormat = this.CustomFormat;
				_DateTimeForm.FormButtons = DateTimeButtons.Buttons_OKTodayCancel;
				_DateTimeForm.ButtonPressed += new FormButtonPressedHandler(OnButtonPressed);
			}
			// The form is reset to the stored value on every open, so a canceled edit leaves
			// nothing behind.
			_DateTimeForm.Value = this.Value;

			// The container is attached again only when a different view asks, so repeated opens
			// from the same view skip it.
			if (this.m_optionView != view)
			{
				this.m_optionView = view;

				_DateTimeForm.SetContainer(view.ElementContainer, null);
			}
			_DateTimeForm.InitializeComponent(view.Size);

			return _DateTimeForm;
		}

		private void OnButtonPressed(object sender, FormButtonPressedEventArgs e)
		{
			switch (e.ButtonsType)
			{
				case FormButtonsType.ButtonOK:
				case FormButtonsType.ButtonCustom1:
				case FormButtonsType.ButtonCustom2:
					// The Today and custom buttons commit the form's value just like OK.
					this.Value = this._DateTimeForm.Value;
					this.m_optionView.BackToPreviousPage();
					break;
				case FormButtonsType.ButtonCancel:
					this.m_optionView.BackToPreviousPage();
					break;
			}
		}
		#endregion

	}
}
