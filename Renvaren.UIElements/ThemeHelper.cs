/*
 * Copies a style value with the first method that applies: Clone, a binary serialization round
 * trip, or a shallow MemberwiseClone.
 */
using System;
using System.Reflection;
using System.Runtime.Serialization;
using System.Runtime.Serialization.Formatters.Binary;
using System.IO;

namespace Renvaren.UIElements
{
	static class ThemeHelper
	{
		public static object CloneStyleValue(object value)
		{
			if (value == null)
				return null;
			Type vType = value.GetType();

			object clone = value;
			if (value is ICloneable cloneable)
				clone = cloneable.Clone();
			else if (vType.IsSerializable) {
				IFormatter f = new BinaryFormatter();
				using (Stream memory = new MemoryStream()) {
					f.Serialize(memory, value);
					memory.Seek(0, SeekOrigin.Begin);
					clone = f.Deserialize(memory);
				}
			} else {
				clone = typeof(object).InvokeMember(
					"MemberwiseClone",
					BindingFlags.NonPublic | BindingFlags.Instance | BindingFlags.Public | BindingFlags.InvokeMethod,
					null,
					value,
					new object[] { }
				);
			}

			// The copy is kept only if Equals reports it equal to the original; otherwise, as with
			// reference equality, the original object is returned.
			if (value.Equals(clone))
				return clone;
			else
				return value;
		}
	}
}
