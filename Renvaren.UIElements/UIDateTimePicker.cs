using System;
using System.ComponentModel;
using System.Diagnostics.CodeAnalysis;
using System.Drawing;
using System.Drawing.Design;
using System.Globalization;
using System.Runtime.CompilerServices;
using System.Windows.Forms;

namespace Renvaren.UIElements
{
    /// <summary>
    /// Control to display the date (and time) values. 
    /// </summary>
    public class UIDateTimePicker : UIBaseComboBox, IDateTimeElement
    {
        /// <summary>
        /// Backing delegate for ValueChanged; raised only through OnValueChanged, which checks it
        /// for null first.
        /// </summary>
        private EventHandler onValueChanged;

        #region member
        private bool _IsNone = false;
        private DateTime _DateTime = DateTime.Now;
        private DateTimeFormatInfo _DateTimeFormat = DateTimeFormatInfo.CurrentInfo;
        private DateTimePickerFormat m_format = DateTimePickerFormat.Long;
        private string m_customFormat = string.Empty;

        #endregion

        #region event handler
        /// <summary>
        /// Occurs when value has been changed.
        /// </summary>
        [Category("Behavior")]
        [SuppressMessage("Microsoft.Design", "CA1070", Justification = "Added suppression.")]
        public event EventHandler ValueChanged
        {
            // The accessors lock on this instance, so adding and removing handlers from several
            // threads cannot lose a subscription.
            [MethodImpl(MethodImplOptions.Synchronized)]
            add { onValueChanged += value; }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove { onValueChanged -= value; }
        }
        #endregion

        /// <summary>
        /// Initializes a new instance of the <see cref="UIDateTimePicker"/> class. 
        /// </summary>
        public UIDateTimePicker()
            : base()
        {
            // DropDown style leaves the label reachable by the mouse; OnDropDownStyleChanged makes
            // it mouse-transparent only for DropDownList.
            DropDownStyle = UIComboBoxStyle.DropDown;
        }

        /// <summary>
        /// Goes to edit mode.
        /// </summary>
        public void GoToEditMode()
        {
            if (ContentElement is UIDateTimeLabel)
                ((UIDateTimeLabel)ContentElement).GoToEditMode();
        }

        #region Drop-down stuff

        /// <summary>
        /// Drop-down date time form.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [Browsable(false)]
        public UIDateTimeForm DateTimeForm
        {
            // Yields null when the drop-down content is missing or of another type, so the
            // forwarding properties below throw rather than silently do nothing in that case.
            get { return DropDownContent == null || !(DropDownContent is UIDateTimeForm) ? null : (DropDownContent as UIDateTimeForm); }
            set
            {
                if (DropDownContent != value)
                {
                    DropDownContent = value;
                    // Replacing the form raises ValueChanged even though Value and IsNone are
                    // untouched.
                    OnValueChanged();
                }
            }
        }

        /// <summary>
        /// Gets the date time roller.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [Browsable(false)]
        public UIDateTimeRoller DropDownRoller
        {
            // Throws NullReferenceException when DateTimeForm is null; the forwarding properties
            // that follow have the same precondition.
            get { return DateTimeForm.DateTimeRoller; }
        }

        #region Properties forwarding

        /// <summary>
        /// Gets or sets the style of the Title bar in the drop-down form.
        /// </summary>
        /// <value>The style of the Title bar in the drop-down form.</value>
        /// <returns>One of the Title bar in the drop-down form.</returns>
        [Category("DropDown")]
        [RefreshProperties(RefreshProperties.All)]
        public DateTimeTitleMode DropDownTitleMode
        {
            get { return DateTimeForm.TitleMode; }
            set { DateTimeForm.TitleMode = value; }
        }

        /// <summary>
        /// Indicates if the DropDownTitleMode property should be serialized.
        /// </summary>
        protected virtual bool ShouldSerializeDropDownTitleMode()
        {
            // Only a non-default title mode is written out by the designer.
            return DropDownTitleMode != DateTimeTitleMode.Default;
        }

        /// <summary>
        /// Resets the DropDownTitleMode property to its default value.
        /// </summary>
        public virtual void ResetDropDownTitleMode()
        {
            DropDownTitleMode = DateTimeTitleMode.Default;
        }

        /// <summary>
        /// Gets or sets the custom format string used to format the title displayed in the drop-down form.
        /// </summary>
        /// <value>The custom format string used to format the title displayed in the drop-down form.</value>
        /// <returns>A String with a custom format. The default is {1}.</returns>
        [Category("DropDown")]
        [RefreshProperties(RefreshProperties.All)]
        [DefaultValue("{1}")]
        [Localizable(true)]
        [Description("The custom format string used to format the title displayed in the touch picker.")]
        public string DropDownTitleFormat
        {
            get { return DateTimeForm.TitleFormat; }
            set { DateTimeForm.TitleFormat = value; }
        }

        /// <summary>
        /// Gets or sets the custom date time format string for format the title and rollers displayed in the drop-down form.
        /// </summary>
        /// <value>The custom date time format string for format the title and rollers displayed in the drop-down form.</value>
        /// <returns>A string specifying the format that is used to display the date and/or time in the touch picker date/time picker. The default is null.
        /// </returns>
        [Category("DropDown")]
        [DefaultValue("")]
        [Localizable(true)]
        [Description("The custom format string used to format the date and/or time displayed in the touch picker.")]
        public string DropDownCustomFormat
        {
            get { return DateTimeForm.CustomFormat; }
            set { DateTimeForm.CustomFormat = value; }
        }

        /// <summary>
        /// Gets or sets width of buttons.
        /// </summary>
        /// <value>Width of the buttons.</value>
        /// <returns>One of the values greater than zero. The default is 70.</returns>
        [Category("DropDown")]
        [DefaultValue(70)]
        public int DropDownButtonWidth
        {
            get { return DateTimeForm.ButtonBar.ButtonWidth; }
            set { DateTimeForm.ButtonBar.ButtonWidth = value; }
        }


        /// <summary>
        /// Gets or sets the buttons displayed within the drop-down.
        /// </summary>
        /// <value>The drop-down form buttons.</value>
        [Category("DropDown")]
        public DateTimeButtons DropDownButtons
        {
            get { return DateTimeForm.FormButtons; }
            set { DateTimeForm.FormButtons = value; }
        }

        /// <summary>
        /// Gets or sets the background color for the drop-down form.
        /// </summary>
        /// <value>The background color for the drop-down form.</value>
        /// <returns>One of the <see cref="Color"/> values. <see cref="Control.BackColor"/> is the default value.</returns>
        [Category("DropDown")]
        [DefaultValue(typeof(Color), "Control")]
        [Description("The color used to display the background within the touch picker.")]
        public Color DropDownBackColor
        {
            get { return DateTimeForm.BackColor; }
            set { DateTimeForm.BackColor = value; }
        }

        /// <summary>
        /// Gets or sets if day and month rollers will be merged into one roller depending on the date format. 
        /// </summary>
        /// <value>True, if day and month will be merged into one roller depending on the format. Otherwise false.</value>
        [Category("DropDown")]
        [Description("If format contains \"...M d...\" or \"...d M...\", day and month will be displayed as one single roller.")]
        public bool EnableMergedDayMonthRoller
        {
            get { return DateTimeForm.EnableMergedDayMonthRoller; }
            set { DateTimeForm.EnableMergedDayMonthRoller = value; }
        }

        /// <summary>
        /// Gets the roller's title text.
        /// </summary>
        /// <value>Roller's title text. If the control is active then it is the text of the content element.</value>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [Category("DropDown")]
        public string DropDownTitleText
        {
            get { return DateTimeForm.TitleText; }
        }

        /// <summary>
        /// Gets or sets the foreground color for the rollers in the drop-down.
        /// </summary>
        /// <value>The foreground color for the rollers in the drop-down form. The default value is <see cref="Control.ForeColor"/> color.</value>
        [Category("Appearance - Roller")]
        [DefaultValue(typeof(Color), "ControlText")]
        [Description("The color used to display the text within the touch picker.")]
        public Color RollerForeColor
        {
            get { return DropDownRoller.ForeColor; }
            set { DropDownRoller.ForeColor = value; }
        }

        /// <summary>
        /// Gets or sets the font used to display text in the rollers.
        /// </summary>
        /// <value>Font used for the text in the rollers in the drop-down form. Default is 16 points <see cref="Font.Name">Tahoma</see>.</value>
        [DefaultValue(typeof(Font), "Tahoma, 16pt")]
        [Category("Appearance - Roller")]
        [Description("The font used to display the text within the touch picker.")]
        public Font RollerFont
        {
            get { return DropDownRoller.Font; }
            set { DropDownRoller.Font = value; }
        }

        /// <summary>
        /// Gets or sets the color that indicates the default values of the rollers.
        /// </summary>
        /// <value>The color indicates the default values. The default value is blue.</value>
        [DefaultValue(typeof(Color), "Blue")]
        [Description("The font used to display the active text within the touch picker.")]
        [Category("Appearance - Roller")]
        public Color RollerDefaultValueColor
        {
            get { return DropDownRoller.DefaultValueColor; }
            set { DropDownRoller.DefaultValueColor = value; }
        }

        /// <summary>
        /// Gets or sets the foreground color for the selected item.
        /// </summary>
        /// <value>The foreground color for the selected item.</value>
        [DefaultValue(typeof(Color), "Empty")]
        [Description("The color used to display the selected text within the touch picker.")]
        [Category("Appearance - Roller")]
        public Color RollerSelectedForeColor
        {
            get { return DropDownRoller.SelectedForeColor; }
            set { DropDownRoller.SelectedForeColor = value; }
        }

        /// <summary>
        /// Gets or sets the interval between minutes in the minutes roller.
        /// </summary>
        /// <value>The interval between minutes in the minutes roller.</value>
        /// <returns>An interger greater than 0, or less than / equal to 30. The default is 5.</returns>
        /// <exception cref="ArgumentOutOfRangeException">The property is set to a value that is less than 1 or greater than 30. </exception>
        [Category("DropDown")]
        [DefaultValue(5)]
        [Description("Specifies the minute interval for the Minute roller.")]
        public int MinuteInterval
        {
            get { return DropDownRoller.MinuteInterval; }
            set { DropDownRoller.MinuteInterval = value; }
        }

        /// <summary>
        /// The text displayed on the None Button.
        /// </summary>
        [Category("DropDown")]
        [DefaultValue("None")]
        [Description("The NONE text displayed on the None Button.")]
        [Localizable(true)]
        public string NoneText
        {
            get
            {
                // Reading the text fills in "None" when it is blank, so the getter can change the
                // button's state; a null button still fails at the return.
                UIButton button = DateTimeForm.ButtonBar.Button(FormButtonsType.ButtonCustom2);
                if (button != null && String.IsNullOrEmpty(button.Text))
                {
                    button.Text = "None";
                }
                return button.Text;
            }
            set
            {
                DateTimeForm.ButtonBar.Button(FormButtonsType.ButtonCustom2).Text = value;
            }
        }

        /// <summary>
        /// The text displayed on the Today Button.
        /// </summary>
        [Category("DropDown")]
        [DefaultValue("Today")]
        [Description("The TODAY text displayed on the Today Button.")]
        [Localizable(true)]
        public string TodayText
        {
            get
            {
                // Same lazy default as NoneText, here with "Today" on the first custom button.
                UIButton button = DateTimeForm.ButtonBar.Button(FormButtonsType.ButtonCustom1);
                if (button != null && String.IsNullOrEmpty(button.Text))
                {
                    button.Text = "Today";
                }
                return button.Text;
            }
            set
            {
                DateTimeForm.ButtonBar.Button(FormButtonsType.ButtonCustom1).Text = value;
            }
        }

        /// <summary>
        /// If the Datetime form can set roller to none value.
        /// </summary>
        [Obsolete("Use property \"DropDownButtons\" instead of \"ShowNone\" ", false)]
        public bool ShowNone
        {
            get { return DateTimeForm.ButtonBar.Button(FormButtonsType.ButtonCustom2).Visible; }
            set { DateTimeForm.ButtonBar.Button(FormButtonsType.ButtonCustom2).Visible = value; }
        }

        /// <summary>
        /// The text displayed when no value is selected.
        /// </summary>
        [Category("DropDown")]
        [DefaultValue("None")]
        [Description("The NONE text displayed on the control.")]
        [Localizable(true)]
        public string NoneValueText
        {
            get { return DateTimeForm.NoneValueText; }
            set { DateTimeForm.NoneValueText = value; }
        }

        #endregion

        #endregion

        #region element properties

        /// <summary>
        /// Gets the UIDateTimeLabel displaying the selected value.
        /// </summary>
        /// <returns>One of the values.</returns>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [Browsable(false)]
        public UIControl DateTimeLabel
        {
            get
            {
                UIControl ctrl = ContentElement;
                return ctrl == null ? null : ctrl;
            }
            set
            {
                ContentElement = value;
            }
        }

        /// <summary>                               
        /// Gets or sets the format of the date displayed in the element.
        /// </summary>
        /// <returns>One of the <see cref="T:System.Windows.Forms.DateTimePickerFormat"></see> values. The default is <see cref="T:System.Windows.Forms.DateTimePickerFormat.Long"></see>.</returns>
        [Category("Appearance")]
        [Description("Determines whether dates and times are displayed using standard or custom formatting.")]
        public DateTimePickerFormat Format
        {
            get { return m_format; }
            set
            {
                if (m_format != value)
                {
                    // The old format is kept so the form follows only when it still mirrored this
                    // control; a format set on the form on its own is not overwritten.
                    DateTimePickerFormat oldFormat = m_format;
                    m_format = value;
                    Invalidate();

                    UIDateTimeForm form = DateTimeForm;
                    // Example: picker Long, form Long, set Short, both become Short; picker Long,
                    // form Time, the form stays Time.
                    if (form != null && oldFormat == form.Format)
                        form.Format = m_format;
                }
            }
        }

        /// <summary>
        /// Gets or sets the text to display with the <see cref="UIDateTimePicker"></see>.
        /// </summary>
        /// <returns>The text to be displayed with the <see cref="UIDateTimePicker"></see>. This property is not relevant to this class.</returns>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [Browsable(false)]
        public override string Text
        {
            get { return ToString(); }
            set { base.Text = value; }
        }

        /// <summary>
        /// Gets or sets the custom format string used to format the date and/or time displayed in the control.
        /// </summary>
        /// <returns>A string specifying the format that is used to display the date and/or time in the <see cref="T:System.Windows.Forms.DateTimePicker"></see>. The default is null.</returns>
        [Category("Appearance")]
        [DefaultValue("")]
        [Description("The custom format string used to format the date and/or time displayed in the control.")]
        [Localizable(true)]
        public string CustomFormat
        {
            get { return m_customFormat; }
            set
            {
                // A set still goes through when the text is unchanged but Format isn't Custom, so
                // assigning the same string switches the control to Custom.
                if (value != m_customFormat || m_format != DateTimePickerFormat.Custom)
                {
                    string oldFormat = m_customFormat;
                    m_customFormat = value;

                    // Clearing the string while in Custom falls back to Long; any other
                    // assignment, even an empty one, forces Custom.
                    if (String.IsNullOrEmpty(m_customFormat) && m_format == DateTimePickerFormat.Custom)
                        m_format = DateTimePickerFormat.Long;
                    else
                        m_format = DateTimePickerFormat.Custom;

                    Invalidate();

                    if (m_format == DateTimePickerFormat.Custom)
                    {
                        UIDateTimeForm form = DateTimeForm;
                        // As with Format, the form's custom format is replaced only while it
                        // matches the previous value of this control.
                        if (form != null && String.Compare(oldFormat, form.CustomFormat) == 0)
                            form.CustomFormat = m_customFormat;
                    }
                }
            }
        }

        /// <summary>
        /// Gets or sets whether no date value is selected.
        /// </summary>
        /// <returns>True if no value has been selected. False otherwise.</returns>
        [Category("Data")]
        [Description("")]
        public bool IsNone
        {
            get { return _IsNone; }
            set
            {
                if (_IsNone != value)
                {
                    _IsNone = value;

                    // The label text is refreshed right away because its text is only computed
                    // from ToString when it is created.
                    UIControl label = DateTimeLabel;
                    if (label != null)
                        label.Text = ToString();

                    // ValueChanged fires on every switch between none and a value, independent of
                    // whether the date changed.
                    OnValueChanged();
                }
            }
        }

        /// <summary>
        /// Gets or sets the date/time value assigned to the control.
        /// </summary>
        /// <returns>The date/time value assigned to the control.</returns>
        [Category("Data")]
        [Description("")]
        public DateTime Value
        {
            get { return _DateTime; }
            set
            {
                if (_DateTime != value)
                {
                    _DateTime = value;
                    // While none is set the date changes quietly; the IsNone = false below then
                    // fires the event once for the switch.
                    if (!IsNone)
                        OnValueChanged();

                    Invalidate();
                }
                // Any assignment, even of the same date, clears the none state, so setting Value
                // is also how a caller leaves none.
                IsNone = false;
            }
        }

        /// <summary>
        /// Gets or sets the maximum date and time that can be selected in the control.
        /// </summary>
        /// <returns>The maximum date and time that can be selected.</returns>
        /// <exception cref="ArgumentException">The value being set is less than <see cref="P:System.DateTimePicker.MinDateTime"></see>.</exception>
        [Category("Behavior")]
        [Description("Gets or sets the maximum date and time that can be selected in the control.")]
        public DateTime MaxDate
        {
            get { return DateTimeForm.DateTimeRoller.MaxDate; }
            set { DateTimeForm.DateTimeRoller.MaxDate = value; }
        }

        /// <summary>
        /// Gets or sets the minimum date and time that can be selected in the control.
        /// </summary>
        /// <returns>The minimum date and time that can be selected.</returns>
        /// <exception cref="ArgumentException">The value being set is greater than <see cref="P:System.DateTimePicker.MaxDateTime"></see>.</exception>
        [Category("Behavior")]
        [Description("Gets or sets the minimum date and time that can be selected in the control.")]
        public DateTime MinDate
        {
            get { return DateTimeForm.DateTimeRoller.MinDate; }
            set { DateTimeForm.DateTimeRoller.MinDate = value; }
        }

        /// <summary>
        /// Gets or sets the background color of selected element.
        /// </summary>
        /// <value>Color value.</value>
        [Category("Appearance")]
        [Description("Gets or sets the selected background color.")]
        public Color SelectedBackColor
        {
            get
            {
                // Without a date time label the getters return Transparent and the setters drop
                // the value.
                return !(ContentElement is UIDateTimeLabel)
                           ? Color.Transparent
                           : ((UIDateTimeLabel)ContentElement).SelectedBackColor;
            }
            set
            {
                if (ContentElement is UIDateTimeLabel)
                {
                    ((UIDateTimeLabel)ContentElement).SelectedBackColor = value;
                }
            }
        }

        /// <summary>
        /// Gets or sets the foreground color of selected element.
        /// </summary>
        /// <value>Color value.</value>
        [Category("Appearance")]
        [Description("Gets or sets the selected foreground color.")]
        public Color SelectedForeColor
        {
            get
            {
                return !(ContentElement is UIDateTimeLabel)
                           ? Color.Transparent
                           : ((UIDateTimeLabel)ContentElement).SelectedForeColor;
            }
            set
            {
                if (ContentElement is UIDateTimeLabel)
                {
                    ((UIDateTimeLabel)ContentElement).SelectedForeColor = value;
                }
            }
        }

        /// <summary>
        /// Gets or sets the Saturday color.
        /// </summary>
        /// <value>The Saturday color.</value>
        [Category("Appearance")]
        [Description("Gets or sets the Saturday color.")]
        public Color SaturdayColor
        {
            get
            {
                return !(ContentElement is UIDateTimeLabel)
                           ? Color.Transparent
                           : ((UIDateTimeLabel)ContentElement).SaturdayColor;
            }
            set
            {
                if (ContentElement is UIDateTimeLabel)
                {
                    ((UIDateTimeLabel)ContentElement).SaturdayColor = value;
                }
            }
        }

        /// <summary>
        /// Gets or sets the Sunday color.
        /// </summary>
        /// <value>The Sunday color.</value>
        [Category("Appearance")]
        [Description("Gets or sets the Sunday color.")]
        public Color SundayColor
        {
            get
            {
                return ContentElement is UIDateTimeLabel == false
                           ? Color.Transparent
                           : ((UIDateTimeLabel)ContentElement).SundayColor;
            }
            set
            {
                if (ContentElement is UIDateTimeLabel)
                {
                    ((UIDateTimeLabel)ContentElement).SundayColor = value;
                }
            }
        }

        /// <summary>
        /// Gets or sets the Saturday color for day roller.
        /// </summary>
        /// <value>The Saturday color for day roller.</value>
        [Category("DropDown")]
        [Description("Gets or sets the Saturday color for day roller.")]
        public Color RollerSaturdayColor
        {
            get { return DateTimeForm.DateTimeRoller.SaturdayColor; }
            set
            {
                DateTimeForm.DateTimeRoller.SaturdayColor = value;
            }
        }

        /// <summary>
        /// Gets or sets the Sunday color for day roller.
        /// </summary>
        /// <value>The Sunday color for day roller.</value>
        [Category("DropDown")]
        [Description("Gets or sets the Sunday color for day roller.")]
        public Color RollerSundayColor
        {
            get { return DateTimeForm.DateTimeRoller.SundayColor; }
            set
            {
                DateTimeForm.DateTimeRoller.SundayColor = value;
            }
        }

        /// <summary>
        /// Gets or sets a value to format dates and times for display.
        /// </summary>
        /// <returns>A <see cref="T:System.Globalization.DateTimeFormatInfo"></see> that provides format information about the current instance of <see cref="DateTimePicker"/>.</returns>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [Browsable(false)]
        public DateTimeFormatInfo DateTimeFormatInfo
        {
            get { return _DateTimeFormat; }
            set
            {
                _DateTimeFormat = value;
                // The form must already exist; a null form throws after the local field has been
                // set.
                DateTimeForm.DateTimeFormatInfo = value;
            }
        }

        #endregion

        #region Methods

        /// <summary>
        /// Creates the content element.
        /// </summary>
        /// <returns>The content element.</returns>
        protected override UIControl CreateContentElement()
        {
            // The right margin equals the arrow width so the label text does not run under the
            // drop-down arrow.
            return new UIDateTimeLabel(this)
            {
                Layout = new ElementLayout(0, 0, ArrowElement.Width, 0),
                Text = ToString()
            };
        }

        /// <summary>
        /// Creates the drop-down content.
        /// </summary>
        /// <returns>The drop-down content.</returns>
        protected override UIControl CreateDropDownContent()
        {
            UIDateTimeForm form = new UIDateTimeForm()
                                           {
                                               Format = Format,
                                               CustomFormat = CustomFormat
                                           };

            // The picker subscribes to the form it creates; a form assigned via DateTimeForm is
            // not hooked here.
            form.ButtonPressed += OnButtonPressed;
            form.ClickOuside += OnClickOuside;
            return form;
        }

        /// <summary>
        /// Raises the <see cref="UIBaseComboBox.MouseDownOutsideDropDown"/> event.
        /// </summary>
        /// <param name="e">A <see cref="MouseEventArgs"/> that contains the event data.</param>
        protected override void OnMouseDownOutsideDropDown(MouseEventArgs e)
        {
            // This builds a new, unattached form just to raise its event; only DroppedDown = false
            // affects this control.
            UIDateTimeForm form = new UIDateTimeForm();
            if (form != null)
            {
                form.OnClickOuside(EventArgs.Empty);
            }
            DroppedDown = false;
        }

        private void OnClickOuside(object sender, EventArgs e)
        {
            DroppedDown = false;
        }

        private void OnButtonPressed(object sender, FormButtonPressedEventArgs e)
        {
            UIDateTimeForm form = DateTimeForm;
            if (form == null)
                return;

            switch (e.ButtonsType)
            {
                case FormButtonsType.ButtonNone: break;
                case FormButtonsType.ButtonCustom2:
                    // None button: sets the none state and closes; OnCloseUp then copies the form
                    // state back.
                    IsNone = true;
                    DroppedDown = false;
                    break;
                case FormButtonsType.ButtonCancel:
                    DroppedDown = false;
                    break;
                case FormButtonsType.ButtonCustom1:
                    // Value is set before IsNone, so if the control was none the date changes
                    // without an event and IsNone = false raises it.
                    Value = form.TodayDate;
                    IsNone = false;
                    DroppedDown = false;
                    break;
                case FormButtonsType.ButtonOK:
                    // Clearing none first means the following Value change raises ValueChanged
                    // whenever the date differs.
                    IsNone = false;
                    Value = form.Value;
                    DroppedDown = false;
                    break;
                default: break;
            }
        }

        /// <summary>
        /// Returns a string that represents the current object.
        /// </summary>
        /// <returns>A string that represents the current object.</returns>
        public override string ToString()
        {
            if (IsNone)
            {
                // Needs DateTimeForm; the none text comes from the form, not from this control.
                return DateTimeForm.NoneValueText;
            }

            switch (Format)
            {
                case DateTimePickerFormat.Long:
                    return _DateTime.ToLongDateString();
                case DateTimePickerFormat.Short:
                    return _DateTime.ToShortDateString();
                case DateTimePickerFormat.Time:
                    return _DateTime.ToShortTimeString();
                case DateTimePickerFormat.Custom:
                    // Only Custom uses DateTimeFormatInfo; the other formats use the current
                    // thread culture.
                    return _DateTime.ToString(m_customFormat, DateTimeFormatInfo);
                default:
                    return String.Empty;
            }
        }

        /// <summary>
        /// Called when the drop down style changed.
        /// </summary>
        protected override void OnDropDownStyleChanged()
        {
            // In DropDownList the label lets mouse input pass through, so clicks reach the combo
            // box instead of starting text editing.
            ContentElement.SetFlags(ElementInternalFlags.TransparentMouse, DropDownStyle == UIComboBoxStyle.DropDownList);
        }

        /// <summary>
        /// Called before drop down.
        /// </summary>
        /// <param name="args">The <see cref="CancelEventArgs"/> instance containing the event data.</param>
        protected override void OnDroppingDown(CancelEventArgs args)
        {
            UIDateTimeForm form = DateTimeForm;
            if (form != null)
            {
                // The form is loaded with the current state before layout so the rollers start on
                // the shown value.
                form.Value = Value;
                form.IsNone = IsNone;
                form.InitializeComponent(Size.Empty);
                form.DateTimeRoller.Focus();
                Size minSize = form.MinimalFormSize;
                // The panel is widened to at least the control's width; its height stays at the
                // form's minimal height.
                if (minSize.Width < Width)
                    form.Size = new Size(Width, form.MinimalFormSize.Height);
                // The rollers are initialized after the size is final, because the resize can
                // change their layout.
                form.DateTimeRoller.InitializeComponent();
            }

            if (ContentElement is UIDateTimeLabel)
            {
                ((UIDateTimeLabel)ContentElement).CancelSelection();
            }

            // The base runs last so the form is prepared before it is shown or the drop-down is
            // cancelled.
            base.OnDroppingDown(args);
        }

        /// <summary>
        /// Called when close up.
        /// </summary>
        /// <param name="args">The <see cref="EventArgs"/> instance containing the event data.</param>
        protected override void OnCloseUp(EventArgs args)
        {
            UIDateTimeForm form = DateTimeForm;
            if (form != null)
            {
                // CloseUp runs before the form is read so the values copied back are its final
                // ones.
                form.CloseUp();
                // The date is kept when the form reports none, so the last real date is still
                // there after leaving none.
                if (!form.IsNone)
                    Value = form.Value;
                IsNone = form.IsNone;
            }
            base.OnCloseUp(args);
        }

        /// <summary>
        /// Called when control lost focus.
        /// </summary>
        protected internal override void OnLostFocus()
        {
            if (ContentElement is UIDateTimeLabel)
            {
                ((UIDateTimeLabel)ContentElement).CancelSelection();
            }
            base.OnLostFocus();
        }

        /// <summary>
        /// Called when the property Value changed.
        /// </summary>
        protected virtual void OnValueChanged()
        {
            if (onValueChanged != null)
                onValueChanged(this, EventArgs.Empty);
        }

        #endregion
    }


}
