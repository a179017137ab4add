using System;
using System.Collections.Generic;
using System.Drawing;
using System.Globalization;
using System.Windows.Forms;
using Renvaren.Drawing;

namespace Renvaren.UIElements
{
	/// <summary>
	/// One wheel of a <see cref="UIDateTimeRoller"/>: the years, months, days (or days with their
	/// month), hours, minutes, seconds or AM/PM allowed by the roller's range, written with the
	/// wheel's part of the date pattern. The default value's item and weekend days are coloured.
	/// </summary>
	public class UIDateTimeValueRoller : UIRoller
	{
		DateTimeValueType m_type;
		string m_pattern;
		int m_step = 1;
		DateTimeFormatInfo m_dtfi;
		DateTime m_min, m_max, m_selected, m_default;
		int[] m_values = new int[0];
		DateTime[] m_dates = new DateTime[0];
		Color m_defaultValueColor = Color.RoyalBlue, m_saturdayColor = Color.Transparent, m_sundayColor = Color.Transparent;

		public UIDateTimeValueRoller(DateTimeValueType type, string pattern, DateTimeFormatInfo dtfi, DateTime min, DateTime max, DateTime selected, DateTime defaultValue)
			: this(type, pattern, 1, dtfi, min, max, selected, defaultValue) { }

		public UIDateTimeValueRoller(DateTimeValueType type, string pattern, int step, DateTimeFormatInfo dtfi, DateTime min, DateTime max, DateTime selected, DateTime defaultValue)
		{
			m_type = type;
			m_pattern = pattern ?? string.Empty;
			m_step = Math.Max(1, step);
			EnableLoopScroll = type != DateTimeValueType.Year && type != DateTimeValueType.AMPM;
			int index = SetRollerRange(min, max, selected, defaultValue, dtfi);
			if (index >= 0)
				Select(index, false, 0);
		}

		public DateTimeValueType ValueType { get { return m_type; } }

		/// <summary>The value of the selected item: the year, month, day, hour... (AM 0, PM 1; for days with month, the item's index).</summary>
		public new int SelectedValue
		{
			get { int i = SelectedIndex; return i >= 0 && i < m_values.Length ? m_values[i] : -1; }
		}

		public DateTime SelectedDateTime
		{
			get { return m_selected; }
			set
			{
				int index = SetRollerRange(m_min, m_max, value, m_default, m_dtfi);
				if (index >= 0)
					Select(index, false, 0);
			}
		}

		public DateTime DefaultValue { get { return m_default; } set { m_default = value; Invalidate(); } }
		public Color DefaultValueColor { get { return m_defaultValueColor; } set { m_defaultValueColor = value; Invalidate(); } }
		public Color SaturdayColor { get { return m_saturdayColor; } set { m_saturdayColor = value; Invalidate(); } }
		public Color SundayColor { get { return m_sundayColor; } set { m_sundayColor = value; Invalidate(); } }

		/// <summary>Whether the roller has a year wheel too (the merged day-month wheel holds the days of the selected year).</summary>
		public bool YearRollerExist { get; set; }

		bool TwelveHours { get { return m_type == DateTimeValueType.Hour && m_pattern.IndexOf('h') >= 0 && m_pattern.IndexOf('H') < 0; } }

		/// <summary>This wheel's run of the pattern ("yyyy", "MMM", "%d"...), or its default.</summary>
		string FieldFormat
		{
			get
			{
				char c = "\0yMdd\0mst"[(int)m_type];
				if (m_type == DateTimeValueType.Hour) c = TwelveHours ? 'h' : 'H';
				for (int i = 0; i < m_pattern.Length; i++)
				{
					int n = 1;
					while (i + n < m_pattern.Length && m_pattern[i + n] == m_pattern[i]) n++;
					if (m_pattern[i] == c && (c != 'd' || n < 3))
						return n == 1 ? "%" + c : m_pattern.Substring(i, n);
					i += n - 1;
				}
				return c == 'y' ? "yyyy" : new string(c, 2);
			}
		}

		/// <summary>Index of the item that shows dt, or -1.</summary>
		public int ConvertDateTimeToSelection(DateTime dt)
		{
			int v;
			switch (m_type)
			{
				case DateTimeValueType.Year: v = dt.Year; break;
				case DateTimeValueType.Month: v = dt.Month; break;
				case DateTimeValueType.Day: v = dt.Day; break;
				case DateTimeValueType.MonthDay: return Array.IndexOf(m_dates, dt.Date);
				case DateTimeValueType.Hour: v = TwelveHours ? dt.Hour % 12 : dt.Hour; break;
				case DateTimeValueType.Minute: v = dt.Minute - dt.Minute % m_step; break;
				case DateTimeValueType.Second: v = dt.Second; break;
				case DateTimeValueType.AMPM: v = dt.Hour >= 12 ? 1 : 0; break;
				default: return -1;
			}
			return Array.IndexOf(m_values, v);
		}

		/// <summary>The selected day (with its month) put into dt; false when nothing is selected.</summary>
		public bool GetDayMonthDate(ref DateTime dt)
		{
			int i = SelectedIndex;
			if (m_type != DateTimeValueType.MonthDay || i < 0 || i >= m_dates.Length)
				return false;
			dt = m_dates[i].Add(dt.TimeOfDay);
			return true;
		}

		public int SetRollerRange(DateTime min, DateTime max, DateTime selected, DateTime defaultValue, DateTimeFormatInfo dtfi, int step)
		{
			m_step = Math.Max(1, step);
			m_values = new int[0];
			return SetRollerRange(min, max, selected, defaultValue, dtfi);
		}

		/// <summary>
		/// Builds the items the range allows for the selected date. Returns the index to select,
		/// or -1 when the items and the selection stay as they are.
		/// </summary>
		public int SetRollerRange(DateTime min, DateTime max, DateTime selected, DateTime defaultValue, DateTimeFormatInfo dtfi)
		{
			m_min = min; m_max = max; m_selected = selected; m_default = defaultValue;
			m_dtfi = dtfi ?? DateTimeFormatInfo.CurrentInfo;
			List<int> values = new List<int>();
			List<DateTime> dates = new List<DateTime>();
			List<string> texts = new List<string>();
			int y = selected.Year, m = selected.Month, from = 0, to = -1;
			switch (m_type)
			{
				case DateTimeValueType.Year: from = min.Year; to = max.Year; break;
				case DateTimeValueType.Month: from = y == min.Year ? min.Month : 1; to = y == max.Year ? max.Month : 12; break;
				case DateTimeValueType.Day:
					from = y == min.Year && m == min.Month ? min.Day : 1;
					to = y == max.Year && m == max.Month ? max.Day : DateTime.DaysInMonth(y, m);
					break;
				case DateTimeValueType.MonthDay:
					for (DateTime d = new DateTime(y, 1, 1); d.Year == y; d = d.AddDays(1))
						if (d >= min.Date && d <= max.Date)
						{
							values.Add(values.Count); dates.Add(d); texts.Add(string.Format(m_dtfi, m_pattern, d));
						}
					break;
				case DateTimeValueType.Hour: to = TwelveHours ? 11 : 23; break;
				case DateTimeValueType.Minute:
				case DateTimeValueType.Second: to = 59; break;
				case DateTimeValueType.AMPM: to = 1; break;
			}
			string f = FieldFormat;
			for (int v = from; v <= to; v += m_type == DateTimeValueType.Minute ? m_step : 1)
			{
				DateTime d;
				switch (m_type)
				{
					case DateTimeValueType.Year: d = new DateTime(v, 1, 1); break;
					case DateTimeValueType.Month: d = new DateTime(y, v, 1); break;
					case DateTimeValueType.Day: d = new DateTime(y, m, v); break;
					case DateTimeValueType.Hour: d = selected.Date.AddHours(v); break;
					case DateTimeValueType.Minute: d = selected.Date.AddMinutes(v); break;
					case DateTimeValueType.Second: d = selected.Date.AddSeconds(v); break;
					default: d = selected.Date.AddHours(12 * v); break;
				}
				values.Add(v); dates.Add(d);
				texts.Add(m_type == DateTimeValueType.AMPM ? (v == 0 ? m_dtfi.AMDesignator : m_dtfi.PMDesignator) : d.ToString(f, m_dtfi));
			}
			bool changed = false;
			string[] old = StringData;
			if (old == null || string.Join("\n", old) != string.Join("\n", texts.ToArray()) || !IntsEqual(values))
			{
				m_values = values.ToArray();
				m_dates = dates.ToArray();
				// the new items reset the selection: that is not reported, the caller selects
				bool locked = HasFlags(ScrollViewFlags.SelectionNtfLocked);
				SetFlags(ScrollViewFlags.SelectionNtfLocked, true);
				StringData = texts.ToArray();
				SetFlags(ScrollViewFlags.SelectionNtfLocked, locked);
				changed = true;
			}
			int index = ConvertDateTimeToSelection(selected);
			if (index < 0 && m_values.Length > 0)
				index = selected < min ? 0 : m_values.Length - 1;
			return changed || index != SelectedIndex ? index : -1;
		}

		bool IntsEqual(List<int> values)
		{
			if (values.Count != m_values.Length) return false;
			for (int i = 0; i < values.Count; i++)
				if (values[i] != m_values[i]) return false;
			return true;
		}

		/// <summary>Draws the default value's item and weekend days in their colours.</summary>
		protected override void OnPaintCell(UIPaintEventArgs e, int row, int col, UIControl template)
		{
			Color c = Color.Empty;
			if (row >= 0 && row < m_dates.Length)
			{
				if (row == ConvertDateTimeToSelection(m_default))
					c = m_defaultValueColor;
				else if (m_type == DateTimeValueType.Day || m_type == DateTimeValueType.MonthDay)
					c = m_dates[row].DayOfWeek == DayOfWeek.Saturday ? m_saturdayColor : m_dates[row].DayOfWeek == DayOfWeek.Sunday ? m_sundayColor : Color.Empty;
			}
			if (c.A == 0)
			{
				base.OnPaintCell(e, row, col, template);
				return;
			}
			Color old = template.ForeColor;
			template.ForeColor = c;
			base.OnPaintCell(e, row, col, template);
			template.ForeColor = old;
		}
	}

	/// <summary>
	/// The text of a <see cref="UIDateTimePicker"/>. In edit mode one part of the date (day,
	/// month, year, hour...) is selected: Left/Right move to another part, Up/Down change it,
	/// Enter/Escape leave edit mode. Weekends and today are shown in their colours.
	/// </summary>
	public class UIDateTimeLabel : UILabel
	{
		readonly UIDateTimePicker m_picker;
		int m_field = -1;

		public UIDateTimeLabel(UIDateTimePicker picker)
		{
			m_picker = picker;
			SelectedBackColor = SystemColors.Highlight;
			SelectedForeColor = SystemColors.HighlightText;
			SaturdayColor = SundayColor = DefaultValueColor = Color.Transparent;
		}

		public Color SelectedBackColor { get; set; }
		public Color SelectedForeColor { get; set; }
		public Color SaturdayColor { get; set; }
		public Color SundayColor { get; set; }
		/// <summary>Colour of the text when the date is today.</summary>
		public Color DefaultValueColor { get; set; }

		public override string DisplayText { get { return m_picker.ToString(); } }

		string Pattern
		{
			get
			{
				DateTimeFormatInfo f = CultureInfo.CurrentCulture.DateTimeFormat;
				switch (m_picker.Format)
				{
					case DateTimePickerFormat.Long: return f.LongDatePattern;
					case DateTimePickerFormat.Short: return f.ShortDatePattern;
					case DateTimePickerFormat.Time: return f.ShortTimePattern;
					default: return m_picker.CustomFormat ?? string.Empty;
				}
			}
		}

		DateTimeFormatInfo Info { get { return m_picker.Format == DateTimePickerFormat.Custom ? m_picker.DateTimeFormatInfo : CultureInfo.CurrentCulture.DateTimeFormat; } }

		/// <summary>The editable runs of the pattern (start, length); weekday names are not editable.</summary>
		List<Point> Fields
		{
			get
			{
				List<Point> fields = new List<Point>();
				string p = Pattern;
				for (int i = 0; i < p.Length; i++)
				{
					int n = 1;
					if (p[i] == '\'')
					{
						while (i + n < p.Length && p[i + n] != '\'') n++;
					}
					else
					{
						while (i + n < p.Length && p[i + n] == p[i]) n++;
						if ("yMdhHmst".IndexOf(p[i]) >= 0 && !(p[i] == 'd' && n > 2))
							fields.Add(new Point(i, n));
					}
					i += n - 1;
				}
				return fields;
			}
		}

		string Format(string pattern)
		{
			// a closing literal keeps one-letter patterns from being read as standard formats
			return m_picker.Value.ToString(pattern + "'\u0001'", Info).TrimEnd('\u0001');
		}

		public void GoToEditMode()
		{
			m_field = m_picker.IsNone || Fields.Count == 0 ? -1 : 0;
			Invalidate();
		}

		public void CancelSelection()
		{
			m_field = -1;
			Invalidate();
		}

		protected override void OnKeyDown(KeyEventArgs e)
		{
			List<Point> fields = Fields;
			if (m_field < 0 || m_field >= fields.Count)
			{
				base.OnKeyDown(e);
				return;
			}
			int step = 0;
			switch (e.KeyCode)
			{
				case Keys.Left: m_field = Math.Max(0, m_field - 1); break;
				case Keys.Right: m_field = Math.Min(fields.Count - 1, m_field + 1); break;
				case Keys.Up: step = 1; break;
				case Keys.Down: step = -1; break;
				case Keys.Return:
				case Keys.Escape: m_field = -1; break;
				default: base.OnKeyDown(e); return;
			}
			if (step != 0)
			{
				DateTime v = m_picker.Value;
				switch (Pattern[fields[m_field].X])
				{
					case 'y': v = v.AddYears(step); break;
					case 'M': v = v.AddMonths(step); break;
					case 'd': v = v.AddDays(step); break;
					case 'h': case 'H': v = v.AddHours(step); break;
					case 'm': v = v.AddMinutes(step); break;
					case 's': v = v.AddSeconds(step); break;
					default: v = v.AddHours(12 * step); break;
				}
				m_picker.Value = v;
			}
			e.Handled = true;
			Invalidate();
		}

		protected override void OnPaint(UIPaintEventArgs e, Rectangle rect)
		{
			DateTime v = m_picker.Value;
			Color c = m_picker.IsNone ? Color.Empty : v.Date == DateTime.Today ? DefaultValueColor :
				v.DayOfWeek == DayOfWeek.Saturday ? SaturdayColor : v.DayOfWeek == DayOfWeek.Sunday ? SundayColor : Color.Empty;
			if (c.A == 0)
				base.OnPaint(e, rect);
			else
				using (SolidBrush b = new SolidBrush(c))
					DrawString(e.Graphics, DisplayText, rect, b);
			List<Point> fields = Fields;
			if (m_field < 0 || m_field >= fields.Count || Font == null)
				return;
			// the selected part is drawn again over its own background
			string before = Format(Pattern.Substring(0, fields[m_field].X));
			string part = Format(Pattern.Substring(fields[m_field].X, fields[m_field].Y));
			using (StringFormat sf = new StringFormat(StringFormat.GenericTypographic))
			{
				sf.FormatFlags |= StringFormatFlags.MeasureTrailingSpaces;
				int x = rect.X + (int)e.Graphics.MeasureString(before, Font, PointF.Empty, sf).Width;
				Rectangle r = new Rectangle(x, rect.Y, (int)Math.Ceiling(e.Graphics.MeasureString(part, Font, PointF.Empty, sf).Width) + 2, rect.Height);
				using (SolidBrush back = new SolidBrush(SelectedBackColor), fore = new SolidBrush(SelectedForeColor))
				{
					e.Graphics.FillRectangle(back, r);
					e.Graphics.DrawAlignedString(part, Font, fore, null, r, Alignment.MiddleLeft, DrawStringOptions.NoWrap);
				}
			}
		}
	}
}
