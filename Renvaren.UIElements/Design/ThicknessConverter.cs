/*
 * Converts thickness values between text, design-time constructor descriptors and edited
 * sub-properties. Text holds four integers in left, top, right, bottom order, split and joined
 * with the culture's list separator. Both the constructor descriptor and the property grid rebuild
 * prefer the single-int All constructor when the value is uniform or All was edited, and otherwise
 * use the four-int constructor. GetProperties limits the expanded view to All and the four sides.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.ComponentModel.Design.Serialization;
using System.Globalization;
using System.Reflection;

namespace Renvaren.UIElements.Design
{
	public class ThicknessConverter : TypeConverter
	{
		public ThicknessConverter() : base()
		{
		}
		public override bool CanConvertFrom(ITypeDescriptorContext context, Type sourceType) 
		{
			if (sourceType == typeof(String)) 
			{
				return true;
			}
			return base.CanConvertFrom(context, sourceType);
		}
		public override bool CanConvertTo(ITypeDescriptorContext context, Type destinationType) 
		{
			// String output needs no check here, because the base converter already accepts string
			// as a target.
			if (destinationType == typeof(InstanceDescriptor)) 
			{
				return true;
			}
			return base.CanConvertTo(context, destinationType);
		}
		public override object ConvertFrom(ITypeDescriptorContext context, CultureInfo culture, object value) 
		{
			string source = value as string;
			if (source == null) 
			{
				return base.ConvertFrom(context, culture, value);
			}
			if (context == null) 
			{
				throw new ArgumentNullException("context");
			}
			source = source.Trim();
			// Text that is empty or only whitespace yields null rather than a thickness.
			if (source.Length == 0) 
			{
				return null;
			}
			if (culture == null) 
			{
				culture = CultureInfo.CurrentCulture;
			}
			// Only the first character of the list separator is used. For example, with a comma,
			// "1, 2, 3, 4" splits into four parts and gives a thickness of 1, 2, 3, 4.
			char listSeparator = culture.TextInfo.ListSeparator[0];
			string[] elements = source.Split(new char[] { listSeparator } );
			int[] valueParts = new int[elements.Length];
			TypeConverter conv = TypeDescriptor.GetConverter(typeof(int));
			for (int i = 0; i < valueParts.Length; i++) 
			{
				// Every part is parsed before the count check, so a malformed number fails with
				// the int converter's error even when the count is also wrong.
				valueParts[i] = (int) conv.ConvertFromString(context, culture, elements[i]);
			}
			if (valueParts.Length != 4) 
			{
				throw new ArgumentException(string.Format("Parse of Text(\"{0}\") expected text in the format \"{1}\" did not succeed.", source,"left, top, right, bottom"));
			}
            // The type built is the edited property's type, so the context must carry a
            // PropertyDescriptor.
            return TypeDescriptor.CreateInstance(context, context.PropertyDescriptor.PropertyType, new Type[] { typeof(int), typeof(int), typeof(int), typeof(int) }, new object[] { valueParts[0], valueParts[1], valueParts[2], valueParts[3]});
		}
		public override object ConvertTo(ITypeDescriptorContext context, CultureInfo culture, object value, Type destinationType) 
		{
			if (destinationType == null) 
			{
				throw new ArgumentNullException("destinationType");
			}
			if (value != null) 
			{
				if (value is Thickness) 
				{
					// Constructors are looked up on the runtime type, which may derive from
					// Thickness.
					Type type1 = value.GetType();
					Thickness thickness1 = (Thickness) value;
					if (destinationType == typeof(string)) 
					{
						if (culture == null) 
						{
							culture = CultureInfo.CurrentCulture;
						}
						// Output uses the separator plus a space, for example "1, 2, 3, 4", which
						// ConvertFrom reads back.
						string separator = culture.TextInfo.ListSeparator + " ";
						TypeConverter converter1 = TypeDescriptor.GetConverter(typeof(int));
						string[] textArray1 = new string[] {converter1.ConvertToString(context, culture, thickness1.Left), converter1.ConvertToString(context, culture, thickness1.Top), converter1.ConvertToString(context, culture, thickness1.Right), converter1.ConvertToString(context, culture, thickness1.Bottom)};
						return string.Join(separator, textArray1);
					}
					if (destinationType == typeof(InstanceDescriptor)) 
					{
						ConstructorInfo info1 = null;
						// A uniform value is emitted through the one-argument All constructor.
						// Otherwise, or if that constructor is missing, the four sides are used.
						if (thickness1.ShouldSerializeAll()) 
						{
							info1 = type1.GetConstructor(new Type[] { typeof(int) });
							if (info1 != null) 
							{
								return new InstanceDescriptor(info1, new object[] { thickness1.All });
							}
						}
						info1 = type1.GetConstructor(new Type[] { typeof(int), typeof(int), typeof(int), typeof(int) });
						if (info1 != null) 
						{
							return new InstanceDescriptor(info1, new object[] { thickness1.Left, thickness1.Top, thickness1.Right, thickness1.Bottom});
						}
					}
				}
			}
			return base.ConvertTo(context, culture, value, destinationType);
		}
		public override object CreateInstance(ITypeDescriptorContext context, IDictionary propertyValues) 
		{
			if (context == null) 
			{
				throw new ArgumentNullException("context");
			}
			if (propertyValues == null) 
			{
				throw new ArgumentNullException("propertyValues");
			}
			// The current value is read so that an edit to All can be told apart from edits to
			// individual sides.
			object obj1 = context.PropertyDescriptor.GetValue(context.Instance);
			Type type1 = context.PropertyDescriptor.PropertyType;

			Thickness thickness1 = (Thickness) obj1;
			object obj2 = null;

			int num1 = (int) propertyValues["All"];
			// A changed All wins and sets every side. For example, with a current All of 5,
			// editing All to 8 builds the value from 8, while editing only Left keeps All at 5, so
			// the four dictionary sides are used.
			if (thickness1.All != num1) 
			{
				obj2 = TypeDescriptor.CreateInstance(context, type1, new Type[] { typeof(int) }, new object[] { num1 });
			}
			else 
			{
                obj2 = TypeDescriptor.CreateInstance(context, type1, new Type[] { typeof(int), typeof(int), typeof(int), typeof(int) }, new object[] { propertyValues["Left"], propertyValues["Top"], propertyValues["Right"], propertyValues["Bottom"] });
			}
			return obj2;
		}
		public override bool GetCreateInstanceSupported(ITypeDescriptorContext context) 
		{
			return true;
		}
		public override PropertyDescriptorCollection GetProperties(ITypeDescriptorContext context, object value, Attribute[] attributes) 
		{
			if (value != null) 
			{
				PropertyDescriptorCollection collection1 = TypeDescriptor.GetProperties(value, attributes);

				// Only these five descriptors are kept, so any other public properties of the
				// value stay out of the grid.
				collection1 = new PropertyDescriptorCollection(new PropertyDescriptor[]{
					collection1["All"], collection1["Left"], collection1["Top"], collection1["Right"], collection1["Bottom"]});

				collection1 = collection1.Sort(new string[] { "All", "Left", "Top", "Right", "Bottom" });
				return collection1;
			}
			// A null value falls back to the base converter.
			return base.GetProperties(context, value, attributes);
		}
		public override bool GetPropertiesSupported(ITypeDescriptorContext context) 
		{
			return true;
		}
	}
}
