using System;

namespace Renvaren.UIElements
{
	#region DateTimeList
	/// <summary>
	/// List of values to be displayed by dropdown date picker.
	/// </summary>
	internal class DateTimeList
	{
		#region fields
		private int			m_firstValue;
		private int			m_itemCount;
		private int			m_indexShift;
		private int			  m_step = 1;
		private object[]	m_optionalValues;
		/// <summary>
		/// Composite format used with the computed value when OptionalValues is null.
		/// </summary>
		public string		TextFormat = "{0:00}";
		#endregion

		#region public methods
		/// <summary>
		/// Creates new list of values.
		/// </summary>
		public DateTimeList()
		{
		}

		/// <summary>
		/// Sets the list values.
		/// </summary>
		/// <param name="firstValue">first value in the list</param>
		/// <param name="count">number of values</param>
        /// <param name="step">diffrence between each pair of values</param>
		/// <returns><c>true</c> if any change took place</returns>
		public bool SetItemCount(int firstValue, int count, int step)
		{
			int oldFirst = m_firstValue;
			int oldCount = m_itemCount;
			m_step = step;
			m_firstValue = firstValue;
            // Integer division: count is a span of raw values, not a number of items. For example,
            // count 60 with step 5 gives 12 items. A step of 0 throws DivideByZeroException.
            m_itemCount = count / m_step;
			// The return value ignores step changes; it reports only changes of the first value or
			// the item count.
			return (oldFirst != m_firstValue || oldCount != m_itemCount);
		}

		/// <summary>
		/// Set or gets the values to be displayed in list. When setter is set it overrides the text formatting.
		/// </summary>
		public object[] OptionalValues
		{
			get{return m_optionalValues;}
			set{m_optionalValues = value;}
		}
		/// <summary>
		/// Gets the first value to be displayed in list.
		/// </summary>
		public int FirstValue
		{
			get{return m_firstValue;}
		}
		/// <summary>
		/// Gets and sets the value of a shift aplied to optional valeus. Required for templates.
		/// </summary>
		public int IndexShift
		{
			get{return m_indexShift;}
			set
			{
				// Values outside 0..Count-1 are ignored.
				if(value >= 0 && value < m_itemCount)
					m_indexShift = value;
			}
		}
        /// <summary>
        /// Gets the value step.
        /// </summary>
        public int Step
        {
            get { return m_step; }
        }
		/// <summary>
		/// Returns the value for selected index
		/// </summary>
		public virtual string this[int index]
		{
			get
			{
				if(m_optionalValues != null)
				{
					// The shift applies only to OptionalValues; formatted values do not use it.
					index += m_indexShift;
					if(index >= 0 && index<m_optionalValues.Length)
						return (string) m_optionalValues[index];
					else
						return null;
				}
				// Example: FirstValue 0 and Step 5 give "00", "05", … for indexes 0, 1, ….
				// FirstValue is multiplied by Step as well.
				return string.Format(TextFormat, (FirstValue + index) * Step);
			}
		}
		/// <summary>
		/// Gets the number of values in a list.
		/// </summary>
		public int Count
		{
			get{return m_itemCount;}
		}
		#endregion
	}
	#endregion
	#region DayMonthList
	/// <summary>
	/// List of days displayed by dropdown time picker.
	/// </summary>
	internal class DayMonthList : DateTimeList
	{
		#region fields
		private DateTime	m_firstDate;
		private int			m_todayIndex = -1;
		#endregion

		#region constructor
		/// <summary>
		/// Creates new instance of list of days;
		/// </summary>
		/// <param name="firstDate">first day and month displayed by the list</param>
		/// <param name="lastDate">last day and month displayed by the list</param>
		/// <param name="format">format of the text in the list</param>
		public DayMonthList(DateTime firstDate, DateTime lastDate, string format)
		{
			SetItemCount(firstDate, lastDate);
			// Null or empty format falls back to month abbreviation and day.
			this.TextFormat = (format == null || format == "") ? "{0:MMM dd}" : format;
		}
		#endregion
		#region public members
		/// <summary>
		/// Returns the string for selected index in list
		/// </summary>
		public override string this[int index]
		{
			get
			{
				// Today's entry shows the literal "Today" instead of the formatted date.
				if(index == m_todayIndex)
					return "Today";
				else
					return string.Format(TextFormat, m_firstDate.AddDays(index));
			}
		}
		internal string GetString(DateTime tm)
		{
			return string.Format(TextFormat, tm);
		}
		/// <summary>
		/// Sets the number of days and month to be displayed in a list.
		/// </summary>
		/// <param name="firstDate">first day and month displayed by the list</param>
		/// <param name="lastDate">last day and month displayed by the list</param>
		/// <returns><c>true</c> if any change occured</returns>
		public bool SetItemCount(DateTime firstDate, DateTime lastDate)
		{
			DateTime oldFirst = m_firstDate;
			m_firstDate = firstDate;
			// Whole days between now and the first date, truncated, so a first date later than now
			// gives a negative index that matches no entry.
			m_todayIndex = (DateTime.Now - m_firstDate).Days;
			// The count is the whole days between the dates, with no +1, so the last date itself
			// falls outside the list range.
			return SetItemCount(0, (lastDate - m_firstDate).Days, 1) || oldFirst != m_firstDate;
		}
		/// <summary>
		/// Converts the DateTime value in the range of the list to list index.
		/// </summary>
		/// <param name="tm">The DateTime to convert to list index.</param>
		/// <returns>The index of the value.</returns>
		public int DateToIndex(DateTime tm)
		{
			// Truncated whole days, so a time of day earlier than the first date's time can yield
			// the previous index.
			return (tm - m_firstDate).Days;
		}
		/// <summary>
		/// Converts an index from the list to DateTime value.
		/// </summary>
		/// <param name="index">The index of the value.</param>
		/// <returns>The converted value.</returns>
		public DateTime IndexToDate(int index)
		{
			return m_firstDate.AddDays(index);
		}
		/// <summary>
		/// Gets the index to today's date in a list.
		/// </summary>
		public int TodayIndex
		{
			get{return m_todayIndex;}
		}
		#endregion
	}
	#endregion
}
