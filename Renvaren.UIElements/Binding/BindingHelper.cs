/*
 * Reads values out of Windows Forms binding managers and their list items using reflection and
 * property descriptors. GetMemberInfo looks up a named property or method on the runtime type of a
 * binding manager. It caches the results in the static table m_membersInfo, and DataSource and
 * BindType use it to read those two properties, including non-public ones. GetPropertyValue
 * resolves a dot-separated member path one segment at a time. FindPropertyValue uses that
 * resolution to find the index of the first list item whose value, or whose named property, equals
 * a given value.
 */
using System;
using System.Collections.Generic;

namespace Renvaren.UIElements.Binding
{
	internal static class BindingHelper
	{
		/// <summary>
		/// GetMemberInfo
		/// </summary>
		static System.Reflection.MemberInfo GetMemberInfo(System.Windows.Forms.BindingManagerBase bmb, string memberName, bool bProperty)
		{
			System.Type type = bmb.GetType();
			// The cache is keyed by the concrete runtime type, so each binding-manager subclass
			// gets its own name-to-member table; the Hashtable indexer yields null for a type not
			// seen yet.
			System.Collections.Hashtable membersInfo = m_membersInfo[type] as System.Collections.Hashtable;
			if (membersInfo == null)
			{
				membersInfo = new System.Collections.Hashtable();
				m_membersInfo[type] = membersInfo;
			}
			System.Reflection.MemberInfo memberInfo = null;
			if (membersInfo != null)
			{
				memberInfo = membersInfo[memberName] as System.Reflection.MemberInfo;
				if (memberInfo == null)
				{
					// Both lookups include non-public instance members, so members that are not
					// public on the manager type can still be found.
					if (bProperty)
						memberInfo = type.GetProperty(memberName, System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.NonPublic);
					else
						memberInfo = type.GetMethod(memberName, System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.NonPublic);

					// Only successful lookups are cached, so a name the type lacks is looked up
					// again by reflection on every call.
					if (memberInfo != null)
						membersInfo[memberName] = memberInfo;
				}
			}
			return memberInfo;
		}

		/// <summary>
		/// DataSource
		/// </summary>
		public static object DataSource(System.Windows.Forms.BindingManagerBase bmb)
		{
			if (bmb != null)
			{
				// Returns null when bmb is null or its type has no property named DataSource.
				System.Reflection.PropertyInfo property = GetMemberInfo(bmb, "DataSource", true) as System.Reflection.PropertyInfo;
				if (property != null)
					return property.GetValue(bmb, null);
			}
			return null;
		}

		/// <summary>
		/// BindType
		/// </summary>
		public static Type BindType(System.Windows.Forms.BindingManagerBase bmb)
		{
			if (bmb != null)
			{
				System.Reflection.PropertyInfo property = GetMemberInfo(bmb, "BindType", true) as System.Reflection.PropertyInfo;
				if (property != null)
					return (System.Type)property.GetValue(bmb, null);
			}
			return null;
		}

		/// <summary>
		/// GetPropertyValue
		/// </summary>
		public static object GetPropertyValue(System.Windows.Forms.BindingManagerBase bindingManager, string dataMember, object o)
		{
			if (o == null || string.IsNullOrEmpty(dataMember))
				return null;
			// A path such as "Order.Customer.Name" becomes three segments resolved in turn.
			string[] propertyPath = dataMember.Split('.');
			return GetPropertyValue(bindingManager, propertyPath, o);
		}

		/// <summary>
		/// GetPropertyValue
		/// </summary>
		public static object GetPropertyValue(System.Windows.Forms.BindingManagerBase bindingManager, string[] propertyPath, object o)
		{
			System.ComponentModel.PropertyDescriptor p;
			// If the manager has no item property with that name, the code falls through to the
			// general per-object walk below.
			if (propertyPath.Length == 1 && bindingManager != null)
			{
				p = bindingManager.GetItemProperties().Find(propertyPath[0], true);// retrieve using PropertyDescriptor in order to be able to lookup list by name
				if (p != null)
					return p.GetValue(o);
			}

			for (int i = 0; i < propertyPath.Length; i++)
			{
				// The second argument of Find makes name matching case-insensitive; the walk
				// returns null as soon as an intermediate value is null or lacks the next segment.
				if (o ==null || (p = System.ComponentModel.TypeDescriptor.GetProperties(o).Find(propertyPath[i], true))==null)
					return null;
				o = p.GetValue(o);
			}

			return o;
		}

		/// <summary>
		/// FindPropertyValue
		/// </summary>
		public static int FindPropertyValue(System.Windows.Forms.CurrencyManager bindingManager, string propName, object value)
		{
			if (value != null && bindingManager != null)
			{
				// With no property name, whole list items are compared with value.Equals, and the
				// first match's index is returned.
				if (string.IsNullOrEmpty(propName))
				{
					System.Collections.IList list = bindingManager.List;
					if (list != null)
					{
						int j = 0;
						foreach (object o in list)
						{
							if (value.Equals(o))
								return j;
							j++;
						}
					}
				}
				else
				{
					System.ComponentModel.PropertyDescriptor p = bindingManager.GetItemProperties().Find(propName, true);
					if (p != null)
					{
						// A searchable IBindingList performs the search itself, and its result is
						// returned unchanged.
						if (bindingManager.List is System.ComponentModel.IBindingList && ((System.ComponentModel.IBindingList)bindingManager.List).SupportsSearching)
							return ((System.ComponentModel.IBindingList)bindingManager.List).Find(p, value);

						// Otherwise the list is scanned linearly, comparing the descriptor's value
						// for each item.
						for (int i = 0; i < bindingManager.List.Count; i++)
						{
							object propertyValue = p.GetValue(bindingManager.List[i]);
							if (value.Equals(propertyValue))
								return i;
						}
					}
					else
					{
						// A name that is not a top-level item property is treated as a dotted path
						// and resolved separately for each item.
						string[] propertyPath = propName.Split('.');
						System.Collections.IList list = bindingManager.List;
						for (int i = 0; i < list.Count; i++)
						{
							object propertyValue = GetPropertyValue(bindingManager, propertyPath, list[i]);
							if (value.Equals(propertyValue))
								return i;
						}
					}
				}
			}
			// -1 means value or bindingManager was null, or no item matched.
			return -1;
		}

		/// <summary>
		/// Maps a binding-manager runtime type to a Hashtable of member name to MemberInfo, shared
		/// by all callers.
		/// </summary>
		static System.Collections.Hashtable m_membersInfo = new System.Collections.Hashtable();
	}
}
