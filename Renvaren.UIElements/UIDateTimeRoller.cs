/*
 * Builds a date/time picker as a row of UIDateTimeValueRoller columns, one for each field found in
 * the active format pattern. Format-affecting properties clear m_initialized, and the rollers are
 * then rebuilt on the next draw or layout pass. Set clamps a new value to MinDate/MaxDate and
 * pushes it into every roller's range and selection, optionally animated. It then raises one
 * selection change, which runs ValidateSelections. That method reads each roller back, rebuilds
 * and clamps the DateTime, raises ValueChanged and re-ranges the rollers. Colors and the default
 * value are forwarded to existing rollers and applied to new ones in OnRollerAdded.
 */
namespace Renvaren.UIElements
{
	using Renvaren.UIElements.Controls;
	using System;
	using System.ComponentModel;
	using System.ComponentModel.Design;
	using System.Drawing;
	using System.Globalization;
	using System.Windows.Forms;

	[Designer(typeof(Renvaren.UIElements.Design.UIElementDesigner), typeof(IDesigner))]
	public class UIDateTimeRoller : UIRollerPanel, IDateTimeElement
	{
		/// <summary>
		/// False means the rollers must be rebuilt from the format pattern. The Format,
		/// CustomFormat, EnableMergedDayMonthRoller, MinDate and MaxDate setters clear it, and
		/// InitializeComponent sets it.
		/// </summary>
		bool m_initialized;

		/// <summary>
		/// Supplies the standard patterns in GetDateTimeFormat and the calendar used to clamp the
		/// day in ValidateSelections.
		/// </summary>
		DateTimeFormatInfo m_DateTimeFormatInfo = DateTimeFormatInfo.CurrentInfo;

		DateTime m_selectedDateTime;
		/// <summary>
		/// Drives ShouldSerializeValue. The Value setter sets it when the value actually changes,
		/// and ResetValue clears it.
		/// </summary>
		bool m_selectedDataTimeSet;

		DateTime m_defaultValue;
		/// <summary>
		/// While false, the DefaultValue getter returns DateTime.Now instead of m_defaultValue.
		/// </summary>
		bool m_defaultValueSet;

		System.Windows.Forms.DateTimePickerFormat m_format = DateTimePickerFormat.Long;
		string m_customFormat = string.Empty;
		bool m_enableMergedDayMonthRoller;

		/// <summary>
		/// Holds flags OR-ed together while the format is parsed, so a pattern with both date and
		/// time fields holds both bits.
		/// </summary>
		internal RollerType m_rollerType;
		Color m_defaultValueColor = Color.RoyalBlue;
		Color m_saturdayColor = Color.Transparent;
		Color m_sundayColor = Color.Transparent;

		DateTime m_MinDate = new DateTime(1900, 1, 1);
		DateTime m_MaxDate = new DateTime(2050, 12, 31);
		/// <summary>
		/// Step passed to the minute roller when it is created or re-ranged.
		/// </summary>
		int m_MinuteInterval = 5;

		public UIDateTimeRoller()
		{
			ShowRollerTitles = true;
		}

		/// <summary>
		/// Captures Value before base scaling and reassigns it afterwards. The setter calls Set
		/// only if m_selectedDateTime no longer equals the captured value.
		/// </summary>
		internal override void Scale(SizeF factor, BoundsSpecified specified)
		{
			DateTime tm = Value;
			base.Scale(factor, specified);
			Value = tm;
		}

		#region redraw
		/// <summary>
		/// Builds the rollers lazily on first paint. If building changed the element's size, this
		/// pass draws nothing and requests a repaint instead, unless this is a containers panel.
		/// </summary>
		internal override void DrawElement(UIPaintEventArgs e, Point pos)
		{
			if (!m_initialized)
			{
				Size oldSize = Size;
				InitializeComponent();
				if (oldSize != Size)
				{
					if (!IsContainersPanel)
						Invalidate();
					return;
				}
			}
			base.DrawElement(e, pos);
		}

		#endregion

		#region properties
		[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public bool IsTimeControl
		{
			get
			{
				// Because the flags are combined, a pattern with both date and time fields (value
				// 3) gives false here. Only a time-only pattern counts as a time control.
				return m_rollerType == RollerType.TimeRoller;
			}
		}

		[Category("Appearance"), Description("Determines whether dates and times are displayed using standard or custom formatting.")]
		public System.Windows.Forms.DateTimePickerFormat Format
		{
			get
			{
				return m_format;
			}
			set
			{
				if (m_format != value)
				{
					m_format = value;
					m_initialized = false;
					Invalidate();
				}
			}
		}

		/// <summary>
		/// Long is the initial format, so only other formats are written by the designer.
		/// </summary>
		protected virtual bool ShouldSerializeFormat()
		{
			if (Format == DateTimePickerFormat.Long)
				return false;
			return true;
		}

		[Category("Behavior"), DefaultValue(""), Localizable(true), Description("The custom format string used to format the date and/or time displayed in the control.")]
		public string CustomFormat
		{
			get
			{
				return m_customFormat;
			}
			// A non-empty string switches m_format to Custom directly and forces a rebuild. An
			// empty string is stored without a rebuild, and GetDateTimeFormat then falls back to
			// the long date pattern while Format stays Custom.
			set
			{
				if (value != m_customFormat)
				{
					m_customFormat = value;
					if (!string.IsNullOrEmpty(value))
					{
						m_format = DateTimePickerFormat.Custom;
						m_initialized = false;
						Invalidate();
					}
				}
			}
		}

		[Category("DateTime Settings"), Description("If format contains \"...M d...\" or \"...d M...\", day and month will be displayed as one single roller.")]
		public bool EnableMergedDayMonthRoller
		{
			get
			{
				return m_enableMergedDayMonthRoller;
			}
			set
			{
				if (value != m_enableMergedDayMonthRoller)
				{
					m_enableMergedDayMonthRoller = value;
					m_initialized = false;
					Invalidate();
				}
			}
		}

		[Category("DateTime Settings"), Description("Specifies the minute interval for the Minute roller.")]
		public int MinuteInterval
		{
			get
			{
				return m_MinuteInterval;
			}
			// Does not rebuild. It only re-ranges an existing minute roller with the new step.
			// Note that DefaultValue may be DateTime.Now here if no default was set.
			set
			{
				if (m_MinuteInterval != value)
				{
					m_MinuteInterval = value;
					UIDateTimeValueRoller dtr = GetDateTimeRoller(DateTimeValueType.Minute);
					if (dtr != null)
						dtr.SetRollerRange(m_MinDate, m_MaxDate, m_selectedDateTime, DefaultValue, m_DateTimeFormatInfo, value);
				}
			}
		}

		[Category("DateTime Settings"), Description("Maximum date and time that can be selected.")]
		public DateTime MaxDate
		{
			get
			{
				return m_MaxDate;
			}
			set
			{
				if (value != m_MaxDate)
				{
					m_MaxDate = value;
					m_initialized = false;
					Invalidate();
				}
			}
		}

		[Category("DateTime Settings"), Description("Specifies the minute interval for the Minute roller.")]
		public DateTime MinDate
		{
			get
			{
				return m_MinDate;
			}
			set
			{
				if (value != m_MinDate)
				{
					m_MinDate = value;
					m_initialized = false;
					Invalidate();
				}
			}
		}

		[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public DateTimeFormatInfo DateTimeFormatInfo
		{
			get
			{
				return m_DateTimeFormatInfo;
			}
			// Compares by reference and does not mark the rollers for rebuild. The new info only
			// takes effect in later parsing, range and day-clamping calls.
			set
			{
				if ((Object)m_DateTimeFormatInfo != (Object)value)
				{
					m_DateTimeFormatInfo = value;
				}
			}
		}

		#region Value

		[Category("DateTime Settings"), Description("The value of the control.")]
		public DateTime Value
		{
			get
			{
				return m_selectedDateTime;
			}
			// The flag is set before Set, which clamps to MinDate/MaxDate. The stored value can
			// therefore differ from the assigned one.
			set
			{
				if (m_selectedDateTime != value)
				{
					m_selectedDataTimeSet = true;
					Set(value, 0);
				}
			}
		}

		protected virtual bool ShouldSerializeValue()
		{
			return m_selectedDataTimeSet;
		}

		/// <summary>
		/// The flag is cleared after the assignment because the setter has just set it.
		/// </summary>
		public virtual void ResetValue()
		{
			Value = DateTime.Now;
			m_selectedDataTimeSet = false;
		}

		[Category("DateTime Settings"), Description("The default value of the control.")]
		public DateTime DefaultValue
		{
			// When unset, each read returns the current time, so two reads can differ.
			get
			{
				if (!m_defaultValueSet)
					return DateTime.Now;
				return m_defaultValue;
			}
			// The cast assumes every roller is a UIDateTimeValueRoller. Rollers only receive the
			// value when IsValid.
			set
			{
				if (m_defaultValue != value)
				{
					m_defaultValue = value;
					m_defaultValueSet = true;
					if (IsValid)
					{
						foreach (UIRoller roller in this.Rollers)
						{
							((UIDateTimeValueRoller)roller).DefaultValue = m_defaultValue;
						}
					}
				}
			}
		}

		protected virtual bool ShouldSerializeDefaultValue()
		{
			return m_defaultValueSet;
		}

		/// <summary>
		/// The flag is cleared after the assignment because the setter has just set it.
		/// </summary>
		public virtual void ResetDefaultValue()
		{
			DefaultValue = DateTime.Now;
			m_defaultValueSet = false;
		}

		/// <summary>
		/// Returns the first roller with the given value type, or null when there is none or the
		/// element is not valid.
		/// </summary>
		public UIDateTimeValueRoller GetDateTimeRoller(DateTimeValueType type)
		{
			if (IsValid)
			{
				foreach (UIRoller roller in this.Rollers)
				{
					if (((UIDateTimeValueRoller)roller).ValueType == type)
						return ((UIDateTimeValueRoller)roller);
				}
			}
			return null;
		}
		#endregion

		[Category("Appearance - Special Colors"), Description("Actual text color. (e.g.: Today's color).")]
		public Color DefaultValueColor
		{
			get
			{
				return m_defaultValueColor;
			}
			set
			{
				if (m_defaultValueColor != value)
				{
					m_defaultValueColor = value;
					if (IsValid)
					{
						foreach (UIRoller roller in this.Rollers)
						{
							((UIDateTimeValueRoller)roller).DefaultValueColor = value;
						}
						Invalidate();
					}
				}
			}
		}

		[Category("Appearance - Special Colors"), Description("Saturday color for day roller.")]
		public Color SaturdayColor
		{
			get
			{
				return m_saturdayColor;
			}
			set
			{
				// Empty is normalized to Transparent, which OnRollerAdded treats as "no special
				// color". Only Day and merged MonthDay rollers take the color.
				if (value.IsEmpty)
					value = Color.Transparent;

				if (value != m_saturdayColor)
				{
					m_saturdayColor = value;
					if (IsValid)
					{
						foreach (UIRoller roller in this.Rollers)
						{
							UIDateTimeValueRoller dtvl = (UIDateTimeValueRoller)roller;
							if (dtvl.ValueType == DateTimeValueType.Day || dtvl.ValueType == DateTimeValueType.MonthDay)
							{
								dtvl.SaturdayColor = m_saturdayColor;
								dtvl.Invalidate();
							}
						}
					}
				}
			}
		}

		[Category("Appearance - Special Colors"), Description("Sunday color for day roller.")]
		public Color SundayColor
		{
			get
			{
				return m_sundayColor;
			}
			set
			{
				if (value.IsEmpty)
					value = Color.Transparent;

				if (value != m_sundayColor)
				{
					m_sundayColor = value;
					if (IsValid)
					{
						foreach (UIRoller roller in this.Rollers)
						{
							UIDateTimeValueRoller dtvl = (UIDateTimeValueRoller)roller;
							if (dtvl.ValueType == DateTimeValueType.Day || dtvl.ValueType == DateTimeValueType.MonthDay)
							{
								dtvl.SundayColor = m_sundayColor;
								dtvl.Invalidate();
							}
						}
					}
				}
			}
		}
		#endregion

		#region Setting
		/// <summary>
		/// Clamps tm to the allowed range and raises ValueChanged before any roller is touched.
		/// Each roller's SetRollerRange returns the index to select, and a negative result means
		/// nothing to apply. With animationTime 0, or when forced to 0 because the element is
		/// hidden, disabled, unpaintable or a template, rollers jump straight to their index.
		/// Otherwise one shared animator scrolls each roller from its old date's index to the new
		/// one. A single OnSelectionChanged follows if any roller moved.
		/// </summary>
		public void Set(DateTime tm, int animationTime)
		{
			if (tm < m_MinDate)
				tm = m_MinDate;
			else if (tm > m_MaxDate)
				tm = m_MaxDate;

			StopScroll();
			if (m_selectedDateTime == tm)
				return;
			DateTime oldDateTime = m_selectedDateTime;
			m_selectedDateTime = tm;
			if (ValueChanged != null)
				ValueChanged(this, EventArgs.Empty);

			if (!IsValid)
				return;

			if (animationTime < 0 || !IsEnabledVisible || !CanInvalidate || IsTemplate)
				animationTime = 0;

			bool bScrolling = false;
			Renvaren.UIElements.Internals.ScrollAnimationHelper animator = null;
			for (int i = 0; i < this.Rollers.Count; i++)
			{
				UIDateTimeValueRoller dtr = (UIDateTimeValueRoller)this.Rollers[i];
				// Selection notifications are locked while the roller is adjusted so its own
				// Select does not fire a change per roller. A lock already held by the caller is
				// left in place afterwards.
				bool bLockedBefore = dtr.HasFlags(ScrollViewFlags.SelectionNtfLocked);
				int oldSel = dtr.SelectedIndex;
				int newSelection = dtr.SetRollerRange(m_MinDate, m_MaxDate, m_selectedDateTime, m_defaultValue, m_DateTimeFormatInfo);
				if (!bLockedBefore)
					dtr.SetFlags(ScrollViewFlags.SelectionNtfLocked, true);

				if (animationTime > 0)
				{
					if (newSelection >= 0)
						bScrolling = true;
					else
						newSelection = dtr.SelectedIndex;

					// The start index comes from the previous value, clamped to the roller's item
					// range. For example, with 12 items an index of 14 becomes 11.
					oldSel = dtr.ConvertDateTimeToSelection(oldDateTime);
					if (oldSel < 0)
						oldSel = 0;
					else if (oldSel >= dtr.DataObjectCount)
						oldSel = dtr.DataObjectCount - 1;

					if (oldSel != newSelection)
					{
						if (animator == null)
							animator = new Renvaren.UIElements.Internals.ScrollAnimationHelper((uint)animationTime);
						animator.AnimateElement(dtr, oldSel, newSelection);
					}
				}
				else if (newSelection >= 0)
				{
					// A pending layout is applied first so Select works on up-to-date cell
					// positions.
					if (dtr.HasFlags(ElementInternalFlags.LayoutUpdated))
						dtr.UpdateLayout();
					dtr.Select(newSelection, false, 0);
					bScrolling = true;
				}
				if (!bLockedBefore)
					dtr.SetFlags(ScrollViewFlags.SelectionNtfLocked, false);
			}

			if (bScrolling)
			{
				if (animator != null)
					animator.DoAnimation();
				OnSelectionChanged(EventArgs.Empty);
			}
		}

		/// <summary>
		/// The selections are folded back into m_selectedDateTime before base handlers run, so they
		/// see the rebuilt value.
		/// </summary>
		protected override void OnSelectionChanged(EventArgs e)
		{
			ValidateSelections();
			base.OnSelectionChanged(e);
		}

		/// <summary>
		/// Starts from the current value's parts and overwrites each part with the matching
		/// roller's selection. The result is clamped and stored, and ValueChanged fires only if it
		/// differs. Rollers are then re-ranged so impossible entries update, with the container's
		/// paint lock briefly lifted so Update can repaint. Both the Hour and AM/PM cases compute
		/// the same combined hour, so roller order does not change the result.
		/// </summary>
		void ValidateSelections()
		{
			int year = m_selectedDateTime.Year;
			int month = m_selectedDateTime.Month;
			int day = m_selectedDateTime.Day;
			int hour = m_selectedDateTime.Hour;
			int minute = m_selectedDateTime.Minute;
			int second = m_selectedDateTime.Second;
			bool hasDate = false;

			foreach (UIRoller roller in this.Rollers)
			{
				if (roller is UIDateTimeValueRoller)
				{
					UIDateTimeValueRoller dtrl = (UIDateTimeValueRoller)roller;
					UIDateTimeValueRoller ampmrl = null;
					switch (dtrl.ValueType)
					{
						case DateTimeValueType.Year:
							year = dtrl.SelectedValue;
							hasDate = true;
							break;
						case DateTimeValueType.Month:
							month = dtrl.SelectedValue;
							hasDate = true;
							break;
						case DateTimeValueType.Day:
							day = dtrl.SelectedValue;
							break;
						case DateTimeValueType.MonthDay:
							DateTime dt = m_selectedDateTime;
							if (dtrl.GetDayMonthDate(ref dt))
							{
								month = dt.Month;
								day = dt.Day;
							}
							break;
						case DateTimeValueType.AMPM:
							ampmrl = GetDateTimeRoller(DateTimeValueType.Hour);
							if (ampmrl != null)
								hour = ampmrl.SelectedValue;
							// AM/PM selects 0 or 1. For example, hour 3 with PM selected gives 3 +
							// 12 = 15, and hour 12 with AM gives 0, while 12 with PM gives 0 +
							// 12 = 12.
							hour = hour % 12 + 12 * dtrl.SelectedValue;
							hour %= 24;
							break;
						case DateTimeValueType.Hour:
							hour = dtrl.SelectedValue;
							ampmrl = GetDateTimeRoller(DateTimeValueType.AMPM);
							if (ampmrl != null)
							{
								hour = hour % 12 + 12 * ampmrl.SelectedValue;
								hour %= 24;
							}
							break;
						case DateTimeValueType.Minute:
							minute = dtrl.SelectedValue;
							break;
						case DateTimeValueType.Second:
							second = dtrl.SelectedValue;
							break;
					}
				}
			}
			// Only a Year or Month roller marks hasDate. Days up to 26 are left alone, and larger
			// days are clamped. For example, day 31 in February of a non-leap year becomes 28.
			if (hasDate && day > 26)
			{
				int monthDays = DateTimeFormatInfo.Calendar.GetDaysInMonth(year, month);
				if (monthDays < day)
					day = monthDays;
			}

			DateTime oldDateTime = m_selectedDateTime;
			m_selectedDateTime = new DateTime(year, month, day, hour, minute, second);
			if (m_selectedDateTime < m_MinDate)
				m_selectedDateTime = m_MinDate;
			else if (m_selectedDateTime > m_MaxDate)
				m_selectedDateTime = m_MaxDate;

			if (ValueChanged != null && oldDateTime != m_selectedDateTime)
				ValueChanged(this, EventArgs.Empty);

			if (this.ElementContainer != null && this.ElementContainer.PaintLocked)
			{
				this.ElementContainer.PaintLocked = false;
				if (SetRollersRange())
					this.ElementContainer.Update();
				this.ElementContainer.PaintLocked = true;
			}
			else if (SetRollersRange() && this.ElementContainer != null)
				this.ElementContainer.Update();
		}

		/// <summary>
		/// Re-ranges every roller against the current value and selects any index it returns,
		/// reporting whether one did. When MinDate and MaxDate share hour and minute (seconds are
		/// not compared), the hour, minute and second rollers are skipped. A time-only control then
		/// skips everything and returns false.
		/// </summary>
		bool SetRollersRange()
		{
			bool bRangeChanged = false;
			if (IsValid)
			{
				bool bSameHour = m_MinDate.Hour == m_MaxDate.Hour && m_MinDate.Minute == m_MaxDate.Minute;
				if (IsTimeControl)
				{
					if (bSameHour)
						return false;
				}
				foreach (UIDateTimeValueRoller dtr in this.Rollers)
				{
					if (bSameHour)
					{
						DateTimeValueType type = dtr.ValueType;
						if (type == DateTimeValueType.Hour || type == DateTimeValueType.Minute || type == DateTimeValueType.Second)
							continue;
					}
					int nValidDate = dtr.SetRollerRange(m_MinDate, m_MaxDate, m_selectedDateTime, m_defaultValue, m_DateTimeFormatInfo);
					if (nValidDate >= 0)
					{
						dtr.Select(nValidDate, false, 0);
						dtr.InvalidateContent();
						bRangeChanged = true;
					}
				}
			}
			return bRangeChanged;
		}

		#endregion

		/// <summary>
		/// Both the current and the default value start at the current time when the style is
		/// applied.
		/// </summary>
		protected override void OnInitializeStyle(Renvaren.UIElements.Themes.UIStyle style, string styleName)
		{
			m_selectedDateTime = DateTime.Now;
			m_defaultValue = m_selectedDateTime;
			base.OnInitializeStyle(style, styleName);
		}

		protected internal override void OnFontChanged(UIElement fontOwner, Font font)
		{
			base.OnFontChanged(fontOwner, font);
		}

		/// <summary>
		/// While rollers are not built and layout is not suspended, building them replaces the base
		/// layout pass.
		/// </summary>
		protected internal override void OnLayoutUpdated()
		{
			if (!m_initialized && !this.IsLayoutSuspended)
			{
				InitializeComponent();
				return;
			}
			base.OnLayoutUpdated();
		}

        /// <summary>
        /// Does nothing until the style is initialized. During a rebuild it clears that flag, so a
        /// reentrant call returns at once. It suspends container layout and redraw, replaces all
        /// rollers from the parsed pattern, restores the flags and redraw state, and resumes
        /// layout. On an already-built control it only resets an unset default value.
        /// </summary>
        public void InitializeComponent()
		{
			if (!HasFlags(ElementInternalFlags.StyleInitialized))
				return;			
			if (!m_initialized)
			{
				UIElementControl container = this.ElementContainer;
				bool redraw = this.SuspendedRedraw;
				SetFlags(ElementInternalFlags.StyleInitialized, false);
				if (container != null)
					container.SuspendElementLayout();
				this.SuspendedRedraw = true;

				Rollers.Clear();

				String format = GetDateTimeFormat();
				InitDateTimePicker(format);

				SetFlags(ElementInternalFlags.StyleInitialized | ElementInternalFlags.RearrangePanel, true);
				m_initialized = true;
				this.SuspendedRedraw = redraw;
				if (container != null)
					container.ResumeElementLayout(true);
			}
			else if (!m_defaultValueSet)
			{
				ResetDefaultValue();
			}
		}

		/// <summary>
		/// Maps Format to a pattern. Time uses the short time pattern, and Custom with an empty
		/// custom string falls back to the long date pattern.
		/// </summary>
		protected String GetDateTimeFormat()
		{			
			String dtFormat = String.Empty;
			switch (this.Format)
			{
				case DateTimePickerFormat.Long:
					dtFormat = DateTimeFormatInfo.LongDatePattern;
					break;
				case DateTimePickerFormat.Short:
					dtFormat = DateTimeFormatInfo.ShortDatePattern;
					break;
				case DateTimePickerFormat.Time:
					dtFormat = DateTimeFormatInfo.ShortTimePattern;
					break;
				default:
					if (this.CustomFormat != null && this.CustomFormat.Length > 0)
						dtFormat = this.CustomFormat;
					else
						dtFormat = DateTimeFormatInfo.LongDatePattern;
					break;
			}
			return dtFormat;
		}

		/// <summary>
		/// Scans the pattern as runs of equal characters. The loop goes one past the end so the
		/// last run is flushed. A run adds a roller when it ends: d (fewer than three), M, y, h/H,
		/// m, s or t. Any other character, such as separators, adds nothing. For example, "dd MMM
		/// yyyy" gives Day, Month and Year rollers. Each roller receives the whole pattern.
		/// </summary>
		protected void InitDateTimePicker(string format)
		{
			if (string.IsNullOrEmpty(format))
				format = DateTimeFormatInfo.LongDatePattern;

			UIDateTimeValueRoller minRoller = null;
			UIDateTimeValueRoller yearRoller = null;
			UIDateTimeValueRoller dayRoller = null;
			UIDateTimeValueRoller monthRoller = null;

			bool twelveHourClock = false;
			bool hideSeconds = false;
			char preChr = ' ';
			int preChrCount = 1;
			int len = format.Length;
			m_rollerType = RollerType.Empty;

			for (int i = 0; i <= len; i++)
			{
				char act = preChr;
				if (i == len || (act = format[i]) != preChr)
				{
					// A merge is tried when a run ends at a single space followed by the other
					// field: a d run of fewer than three before M, or an M run before d. The
					// following run is consumed, and scanning resumes at the character after it.
					// For example, "d MMMM yyyy" becomes one MonthDay roller plus a Year roller.
					if (m_enableMergedDayMonthRoller && act == ' ')
					{
						if (i + 1 < len)
						{
							char searched = ' ';
							int pos = i + 1;
							if (preChr == 'd' && format[pos] == 'M' && preChrCount < 3)
								searched = 'M';
							else if (preChr == 'M' && format[pos] == 'd')
								searched = 'd';
							while (pos < len && format[pos] == searched)
								pos++;
							if (searched != ' ')
							{
								m_rollerType |= RollerType.DateRoller;
								if (searched == 'M')
									dayRoller = AddDateRoller("Day", DateTimeValueType.MonthDay, "{0:dd MMM}");
								else
								{
									dayRoller = AddDateRoller("Day", DateTimeValueType.MonthDay, "{0:MMM dd}");
									// A merged MMM-dd roller that ends up first is left-aligned.
									if (this.Rollers.Count == 1)
										dayRoller.TextAlignment = Renvaren.Drawing.Alignment.Left;
								}

								if (pos == len)
									break;
								i = pos;
								preChr = format[i];
								preChrCount = 1;
								continue;
							}
						}
					}

					if (preChr == 'd')
					{
						// Runs of three or more d are day-name formats in .NET and get no roller.
						if (preChrCount < 3)
						{
							m_rollerType |= RollerType.DateRoller;
							AddDateRoller("Day", DateTimeValueType.Day, format);
						}
					}
					else if (preChr == 'M')
					{
						m_rollerType |= RollerType.DateRoller;
						monthRoller = AddDateRoller("Month", DateTimeValueType.Month, format);
						// The month roller is remembered only when it is the first roller and
						// shows a name (three or more M). It is left-aligned later if other
						// rollers follow.
						if (preChrCount < 3 || this.Rollers.Count > 1)
							monthRoller = null;
					}
					else if (preChr == 'y')
					{
						m_rollerType |= RollerType.DateRoller;
						yearRoller = AddDateRoller("Year", DateTimeValueType.Year, format);
					}
					else if (preChr == 'h' || preChr == 'H')
					{
						m_rollerType |= RollerType.TimeRoller;
						// A lowercase h means a 12-hour clock, so an AM/PM roller is appended
						// after parsing unless a later t run clears the flag.
						twelveHourClock = (preChr == 'h');
						AddTimeRoller("Hour", DateTimeValueType.Hour, format, 1);
					}
					else if (preChr == 'm')
					{
						m_rollerType |= RollerType.TimeRoller;
						minRoller = AddTimeRoller("Minute", DateTimeValueType.Minute, format, m_MinuteInterval);
					}
					else if (preChr == 's')
					{
						m_rollerType |= RollerType.TimeRoller;
						AddTimeRoller("Second", DateTimeValueType.Second, format, 1);
						// When seconds are shown and MinuteInterval exceeds 1, the minute roller
						// is re-ranged below with step 1.
						hideSeconds = (m_MinuteInterval > 1);
					}
					else if (preChr == 't')
					{
						// The pattern supplies its own AM/PM roller, so the flag set by an earlier
						// h is cleared.
						twelveHourClock = false;
						m_rollerType |= RollerType.TimeRoller;
						AddTimeRoller("AM/PM", DateTimeValueType.AMPM, format, 1);
					}
					preChr = act;
					preChrCount = 1;
				}
				else preChrCount++;
			}

			if (hideSeconds && minRoller != null)
				minRoller.SetRollerRange(m_MinDate, m_MaxDate, m_selectedDateTime, DefaultValue, m_DateTimeFormatInfo, 1);

			if (twelveHourClock)
				AddTimeRoller("AM/PM", DateTimeValueType.AMPM, format, 1);
			if (monthRoller != null && this.Rollers.Count > 1)
				monthRoller.TextAlignment = Renvaren.Drawing.Alignment.Left;

			if (dayRoller != null)
			{
				// The merged day roller is told whether a separate year roller exists, and is
				// re-ranged only when that changes.
				bool oldYearRollerExists = dayRoller.YearRollerExist;
				dayRoller.YearRollerExist = (yearRoller != null);
				if (oldYearRollerExists != dayRoller.YearRollerExist)
					dayRoller.SetRollerRange(m_MinDate, m_MaxDate, m_selectedDateTime, m_defaultValue, m_DateTimeFormatInfo);
			}
		}

		/// <summary>
		/// Creates a time roller with the given step and the current range and values, then adds it
		/// under the title.
		/// </summary>
		UIDateTimeValueRoller AddTimeRoller(string title, DateTimeValueType type, string timePattern, int step)
		{
			UIDateTimeValueRoller roller = new UIDateTimeValueRoller(type, timePattern, step, DateTimeFormatInfo, m_MinDate, m_MaxDate, m_selectedDateTime, m_defaultValue);
			Rollers.Add(roller, Size.Empty, title);
			return roller;
		}

		/// <summary>
		/// Date rollers are created with the current range, value and default, but without a step.
		/// </summary>
		UIDateTimeValueRoller AddDateRoller(string title, DateTimeValueType type, string datePattern)
		{
			UIDateTimeValueRoller roller = new UIDateTimeValueRoller(type, datePattern, DateTimeFormatInfo, m_MinDate, m_MaxDate, m_selectedDateTime, m_defaultValue);
			Rollers.Add(roller, Size.Empty, title);
			return roller;
		}

		/// <summary>
		/// Copies the default-value, Saturday and Sunday colors unless they are Transparent or
		/// Empty; the weekend colors go only to Day and MonthDay rollers. The current value is
		/// applied after the base handler runs.
		/// </summary>
		protected internal override void OnRollerAdded(UIElementEventArgs e)
		{
			if (e.Element is UIDateTimeValueRoller)
			{
				UIDateTimeValueRoller dtr = e.Element as UIDateTimeValueRoller;
				dtr.SetContainer(ElementContainer, this);
				if (m_defaultValueColor != Color.Transparent && !m_defaultValueColor.IsEmpty)
					dtr.DefaultValueColor = m_defaultValueColor;
				if (dtr.ValueType == DateTimeValueType.Day || dtr.ValueType == DateTimeValueType.MonthDay)
				{
					if (m_saturdayColor != Color.Transparent && !m_saturdayColor.IsEmpty)
						dtr.SaturdayColor = m_saturdayColor;
					if (m_sundayColor != Color.Transparent && !m_sundayColor.IsEmpty)
						dtr.SundayColor = m_sundayColor;
				}
				base.OnRollerAdded(e);
				dtr.SelectedDateTime = m_selectedDateTime;
			}
		}

		/// <summary>
		/// Raised by Set, and by ValidateSelections only when the rebuilt value differs from the
		/// previous one.
		/// </summary>
		public event EventHandler ValueChanged;

		/// <summary>
		/// Holds one roller's linear scroll from a start to a finish pixel position.
		/// </summary>
		struct DTAnimationInfo
		{
			UIDateTimeValueRoller doc;
			uint uStartTime;
			int startPos;
			public float stepSize;
			public int finishPos;
			/// <summary>
			/// Moves to the finish position at the end, or otherwise to start plus elapsed time
			/// times stepSize. It returns false only when no move was needed and start equals
			/// finish.
			/// </summary>
			public bool Move(bool bEnd, uint now)
			{
				int screenPos;
				if (bEnd)
					screenPos = finishPos;
				else
				{
					int nSteps = (int)( now - uStartTime);
					screenPos = startPos + (int) (nSteps * stepSize);
				}
			
				if (doc.ScrollPosition.Y != screenPos)
				{
					doc.SilentScrollPositionChange(new Point(0, screenPos));
					return true;
				}
				if (finishPos != startPos)
					return true;
				return false;
			}

			public void SetStart(uint startTime)
			{
				this.uStartTime = startTime;
			}

			/// <summary>
			/// For a looping roller a target above the start wraps forward. For example, with cell
			/// height 40, 12 items, start 400 and new index 2, finish becomes 40 × 14 = 560, and
			/// over 200 time units stepSize is 0.8.
			/// </summary>
			public void Calculate(UIDateTimeValueRoller doc, int oldSel, int newSelection, int animationTime)
			{
				if (oldSel < 0)
					oldSel = 0;
				else if (oldSel >= doc.DataObjectCount)
				{
					oldSel = doc.DataObjectCount - 1;
					doc.InvalidateContent();
				}

				this.doc = doc;
				startPos = doc.ScrollPosition.Y;
				finishPos = doc.CellSize.Height * newSelection;
				if (doc.CanScrollInLoop())
				{
					if (finishPos < startPos)
						finishPos = doc.CellSize.Height * (doc.DataObjectCount + newSelection);
				}

				stepSize = (animationTime > 0) ? (float)(finishPos - startPos) / (float)animationTime : 0;
			}
		}

		/// <summary>
		/// Re-exposes the base collection but hides it from the property grid and designer
		/// serialization.
		/// </summary>
		[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public new UIRollerCollection Rollers
		{
			get { return base.Rollers; }
		}

		/// <summary>
		/// The values 1 and 2 are combined as bits in m_rollerType.
		/// </summary>
		internal enum RollerType
		{
			Empty = 0,
			DateRoller,
			TimeRoller,
		};
	}
}
