/*
 * Late-bound access to properties, fields and methods of any object by name, for callers that work
 * on types they don't reference directly. Every member returns null or does nothing when the
 * target is null or the member isn't found, so a missing member can't be told apart from a null
 * value.
 */
namespace Renvaren.UIElements
{
	using System;
	using System.Reflection;

	/// <summary>
	/// Provides properties to set and get another class' properties and methods
	/// </summary>
	internal static class ReflectionHelper
	{
		public static object GetProperty(object component, string propertyName)
		{
			if (component == null)
				return null;
			
			// Searches public and non-public instance members. The overload below differs:
			// Type.GetProperty(name, type) finds only public properties with that return type.
			PropertyInfo prop = component.GetType().GetProperty(propertyName, BindingFlags.Instance | BindingFlags.Public | BindingFlags.NonPublic);
			if (prop != null)
				return prop.GetValue(component, null);

			return null;
		}

		public static object GetProperty(object component, string propertyName, Type returnType)
		{
			if (component == null)
				return null;
			
			PropertyInfo prop = component.GetType().GetProperty(propertyName, returnType);
			if (prop != null)
				return prop.GetValue(component, null);

			return null;
		}

		public static void SetProperty(object component, string propertyName, object value)
		{
			if (component == null)
				return;

			PropertyInfo prop = component.GetType().GetProperty(propertyName, BindingFlags.Instance | BindingFlags.Public | BindingFlags.NonPublic); 
			if (prop != null)
				prop.SetValue(component, value, null);		
		}
				
		public static void SetProperty(object component, string propertyName, Type returnType, object value)
		{
			if (component == null)
				return;

			PropertyInfo prop = component.GetType().GetProperty(propertyName, returnType); 
			if (prop != null)
				prop.SetValue(component, value, null);		
		}

		/// <summary>
		/// The parameter types pick one overload exactly. A method with no return value also yields
		/// null.
		/// </summary>
		public static object InvokeMethod(object component, string methodName, Type[] parameterTypes, params object[] parameters)
		{
			if (component == null)
				return null;

			MethodInfo method = component.GetType().GetMethod(methodName, BindingFlags.Instance | BindingFlags.Public | BindingFlags.NonPublic, null, parameterTypes, null);
			if (method != null)
				return method.Invoke(component, parameters);
			return null;
		}
				
		public static object InvokeMethod(object component, string methodName, params object[] parameters)
		{
			if (component == null)
				return null;

			// Without parameter types, GetMethod throws AmbiguousMatchException if the name has
			// several overloads.
			MethodInfo method = component.GetType().GetMethod(methodName, BindingFlags.Instance | BindingFlags.Public | BindingFlags.NonPublic);
			if (method != null)
				return method.Invoke(component, parameters);
			return null;
		}
		
		public static object GetField(object component, string fieldName)
		{
			if (component == null)
				return null;
						
			// Looks at public and non-public instance fields. A missing field yields null here and
			// is skipped silently in SetField.
			FieldInfo field = component.GetType().GetField(fieldName, BindingFlags.Instance | BindingFlags.Public | BindingFlags.NonPublic);
			if (field != null)
				return field.GetValue(component);				
			return null;
		}
		
		public static void SetField(object component, string fieldName, object value)
		{
			if (component == null)
				return;

			FieldInfo field = component.GetType().GetField(fieldName, BindingFlags.Instance | BindingFlags.Public | BindingFlags.NonPublic);
			if (field != null)
				field.SetValue(component, value);		
		}		
	}
}
