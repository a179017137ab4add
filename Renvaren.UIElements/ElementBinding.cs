/*
 * Keeps one property of a bindable element in step with a value reached through a dotted member
 * path on a data source. BindTo takes a BindingManagerBase from the element's BindingContext for
 * non-primitive sources and follows its current item, also listening to that item's
 * PropertyChanged; each change reads, converts or formats the value and sets the element property.
 * In the other direction, the element property's value-changed hook or the control's Validated
 * event writes the element value into the last member of the path, depending on the update mode.
 * BindTo uses the element's BindingContext, so the element should be set first; without a context,
 * a list source is bound as one object.
 */
using System;
using System.ComponentModel;
using System.Globalization;
using System.Windows.Forms;
using Renvaren.UIElements.Binding;
using Renvaren.UIElements.Design.Binding;

namespace Renvaren.UIElements
{
	/// <summary>
	/// Binds a property of an element to a member (a dotted path) of a data source: the element
	/// takes the member's value, formatted, whenever the source or its current item changes, and
	/// unless the update mode is Never the element's changes go back to the source (on each change,
	/// or on validation).
	/// </summary>
	[TypeConverter(typeof(ElementBindingConverter))]
	public class ElementBinding
	{
		public const DataSourceUpdateMode DefaultDataSourceUpdateMode = DataSourceUpdateMode.OnValidation;

		IBindableElement m_element;
		object m_dataSource, m_item;
		BindingManagerBase m_manager;
		PropertyDescriptor m_elementProperty;
		IElementBindingValueConverter m_converter;
		IFormatProvider m_formatInfo;
		object m_converterParameter;
		/// <summary>
		/// m_inPush is set while writing to the source, so the item's resulting PropertyChanged
		/// does not read the value back; m_inPull is set while setting the element, so its
		/// value-changed hook does not write back.
		/// </summary>
		bool m_inPush, m_inPull;

		public ElementBinding(string propertyName, string dataMember, DataSourceUpdateMode dataSourceUpdateMode, bool formattingEnabled)
			: this(propertyName, dataMember, dataSourceUpdateMode, null, formattingEnabled) { }
		public ElementBinding(string propertyName, string dataMember, DataSourceUpdateMode dataSourceUpdateMode, object nullValue, bool formattingEnabled)
			: this(propertyName, dataMember, dataSourceUpdateMode, nullValue, formattingEnabled, string.Empty) { }
		public ElementBinding(string propertyName, string dataMember, DataSourceUpdateMode dataSourceUpdateMode, object nullValue, bool formattingEnabled, string formatString)
			: this(propertyName, dataMember, dataSourceUpdateMode, nullValue, formattingEnabled, formatString, null, null, null) { }
		public ElementBinding(string propertyName, string dataMember, DataSourceUpdateMode dataSourceUpdateMode, object nullValue, bool formattingEnabled, string formatString,
			IElementBindingValueConverter converter, IFormatProvider formatInfo, object converterParameter)
		{
			PropertyName = propertyName ?? string.Empty;
			DataMember = dataMember ?? string.Empty;
			DataSourceUpdateMode = dataSourceUpdateMode;
			NullValue = nullValue;
			FormattingEnabled = formattingEnabled;
			FormatString = formatString ?? string.Empty;
			m_converter = converter;
			m_formatInfo = formatInfo;
			m_converterParameter = converterParameter;
		}

		public string PropertyName { get; private set; }
		public string DataMember { get; set; }
		public DataSourceUpdateMode DataSourceUpdateMode { get; set; }
		public object NullValue { get; set; }
		public bool FormattingEnabled { get; set; }
		public string FormatString { get; set; }
		[Browsable(false)] public IBindableElement BindableElement { get { return m_element; } }

		internal void SetBindableElement(IBindableElement element)
		{
			// The previous element's hooks are removed before the new element's are added, so a
			// binding moved between elements listens to only one of them.
			if (m_elementProperty != null && m_element != null)
				m_elementProperty.RemoveValueChanged(m_element, OnElementValueChanged);
			UIControl c = m_element as UIControl;
			if (c != null) c.Validated -= OnElementValidated;
			m_element = element;
			// The property is looked up by name ignoring case; if none is found, ReadValue and
			// WriteValue both do nothing.
			m_elementProperty = element == null ? null : TypeDescriptor.GetProperties(element).Find(PropertyName, true);
			if (m_elementProperty != null)
				m_elementProperty.AddValueChanged(element, OnElementValueChanged);
			if ((c = element as UIControl) != null) c.Validated += OnElementValidated;
		}

		/// <summary>Binds to a data source (a list, through its current item, or one object); null unbinds.</summary>
		public void BindTo(object dataSource)
		{
			if (m_manager != null) m_manager.CurrentChanged -= OnCurrentChanged;
			// The old item's PropertyChanged handler is dropped before the source is replaced.
			SetItem(null);
			m_manager = null;
			m_dataSource = dataSource;
			if (dataSource == null) return;
			BindingContext bc = m_element != null ? m_element.BindingContext : null;
			// Strings and primitive values get no manager; they become the item itself, and with
			// an empty DataMember their value is used as is.
			if (bc != null && !(dataSource is string) && !dataSource.GetType().IsPrimitive)
			{
				m_manager = bc[dataSource];
				m_manager.CurrentChanged += OnCurrentChanged;
			}
			// The current value is loaded at once rather than at the first change.
			OnCurrentChanged(this, EventArgs.Empty);
		}

		void SetItem(object item)
		{
			INotifyPropertyChanged n = m_item as INotifyPropertyChanged;
			if (n != null) n.PropertyChanged -= OnItemPropertyChanged;
			m_item = item;
			if ((n = item as INotifyPropertyChanged) != null) n.PropertyChanged += OnItemPropertyChanged;
		}

		void OnCurrentChanged(object sender, EventArgs e)
		{
			object item = m_dataSource;
			if (m_manager != null)
				item = m_manager.Position >= 0 && m_manager.Count > 0 ? m_manager.Current : null;
			SetItem(item);
			ReadValue();
		}

		void OnItemPropertyChanged(object sender, PropertyChangedEventArgs e) { ReadValue(); }

		object SourceValue()
		{
			if (string.IsNullOrEmpty(DataMember)) return m_item;
			string[] path = DataMember.Split('.');
			return m_manager is CurrencyManager ? BindingHelper.GetPropertyValue(m_manager, path, m_item) : BindingHelper.GetPropertyValue(null, path, m_item);
		}

		/// <summary>The element's property takes the data member's value.</summary>
		void ReadValue()
		{
			if (m_elementProperty == null || m_item == null || m_inPush) return;
			object value = SourceValue();
			Type type = m_elementProperty.PropertyType;
			CultureInfo culture = m_formatInfo as CultureInfo ?? CultureInfo.CurrentCulture;
			// A converter receives every value, including null; without one, null or DBNull
			// becomes NullValue, and formatting applies only to an IFormattable value going into a
			// string property, such as a decimal with FormatString "C".
			if (m_converter != null)
				value = m_converter.Format(value, type, m_converterParameter, culture);
			else if (value == null || value is DBNull)
				value = NullValue;
			else if (FormattingEnabled && type == typeof(string) && value is IFormattable)
				value = ((IFormattable)value).ToString(FormatString.Length > 0 ? FormatString : null, m_formatInfo ?? culture);
			value = ChangeType(value, type, culture);
			m_inPull = true;
			try { m_elementProperty.SetValue(m_element, value); }
			finally { m_inPull = false; }
		}

		static object ChangeType(object value, Type type, CultureInfo culture)
		{
			// A value already of the target type passes through; null into a value-type property
			// becomes that type's default, such as 0 for int.
			if (value == null || type.IsInstanceOfType(value))
				return value == null && type.IsValueType ? Activator.CreateInstance(type) : value;
			if (type == typeof(string))
				return Convert.ToString(value, culture);
			// A type converter is tried before the generic fallback, so the string "12" into an
			// int property goes through Int32Converter with the culture.
			TypeConverter tc = TypeDescriptor.GetConverter(type);
			if (tc.CanConvertFrom(value.GetType()))
				return tc.ConvertFrom(null, culture, value);
			Type t = Nullable.GetUnderlyingType(type) ?? type;
			// Convert.ChangeType cannot produce an enum, so enums are built from their numeric
			// value; a long 2 becomes the member whose value is 2.
			return t.IsEnum ? Enum.ToObject(t, value) : Convert.ChangeType(value, t, culture);
		}

		/// <summary>
		/// With update mode Never, neither this handler nor the one below writes, so the source
		/// only feeds the element.
		/// </summary>
		void OnElementValueChanged(object sender, EventArgs e)
		{
			if (DataSourceUpdateMode == DataSourceUpdateMode.OnPropertyChanged) WriteValue();
		}

		void OnElementValidated(object sender, EventArgs e)
		{
			if (DataSourceUpdateMode == DataSourceUpdateMode.OnValidation) WriteValue();
		}

		/// <summary>The element's value goes back to the data member (parsed to its type).</summary>
		void WriteValue()
		{
			// Without a DataMember there is nothing to assign; m_inPull stops a value just set by
			// ReadValue from being pushed straight back.
			if (m_inPull || m_item == null || m_elementProperty == null || string.IsNullOrEmpty(DataMember)) return;
			object target = m_item;
			string[] path = DataMember.Split('.');
			// All path segments but the last are walked to reach the object that owns the final
			// property; "Customer.Address.City" reads Customer, then Address, and sets City on it.
			// A null link stops the walk, and nothing is written.
			for (int i = 0; i < path.Length - 1 && target != null; i++)
				target = BindingHelper.GetPropertyValue(null, new string[] { path[i] }, target);
			PropertyDescriptor p = target == null ? null : TypeDescriptor.GetProperties(target).Find(path[path.Length - 1], true);
			if (p == null || p.IsReadOnly) return;
			CultureInfo culture = m_formatInfo as CultureInfo ?? CultureInfo.CurrentCulture;
			object value = m_elementProperty.GetValue(m_element);
			if (m_converter != null)
				value = m_converter.Parse(value, p.PropertyType, m_converterParameter, culture);
			else if (value == null || Equals(value, NullValue))
				value = m_item is System.Data.DataRowView ? (object)DBNull.Value : null;
			m_inPush = true;
			// Null and DBNull are written unconverted; other values are changed to the member's
			// type, and a conversion that throws leaves this method, with finally still clearing
			// m_inPush.
			try { p.SetValue(target, value == null || value is DBNull ? value : ChangeType(value, p.PropertyType, culture)); }
			finally { m_inPush = false; }
		}
	}
}
