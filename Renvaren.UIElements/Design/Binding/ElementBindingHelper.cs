/*
 * Builds the list of property paths that a design-time binding picker can offer for a data source,
 * and works on element-binding collections through reflection. GetDataSourcePropertyList starts
 * with the sentinel entries, then asks the BindingContext for the item properties at dataMember
 * and hands them to AddPropertyList. AddPropertyList walks nested reference-type properties
 * recursively to build dotted paths. The binding helpers never name a binding type: they read it
 * from the collection's string indexer "Item", build instances through
 * TypeDescriptor.CreateInstance, and call the collection's public Clear and Add by name. No state
 * is kept between calls.
 */
using System;
using System.Reflection;
using System.ComponentModel;
using System.Windows.Forms;
using System.Collections.Generic;
using System.Globalization;

namespace Renvaren.UIElements.Design.Binding
{
    #region Element Binding

    public static class ElementBindingHelper
    {
        public const string NoneString = "(None)";
        public const string DefaultString = "(Default)";
        public const string DataContextString = "(DataContext)";

        public static List<string> GetDataSourcePropertyList(BindingContext context, Object dataSource, string dataMember)
        {
            return GetDataSourcePropertyList(context, dataSource, dataMember, false);
        }

        public static List<string> GetDataSourcePropertyList(BindingContext context, Object dataSource, string dataMember, bool addDefault)
        {
            return GetDataSourcePropertyList(context, dataSource, dataMember, addDefault, false, false);
        }

        /// <summary>
        /// Entries come in a fixed order: "(None)" always, then "(Default)", then "(DataContext)",
        /// then property paths. With a null context or dataSource, only the sentinels are returned.
        /// </summary>
        public static List<string> GetDataSourcePropertyList(BindingContext context, Object dataSource, string dataMember, 
            bool addDefault, bool addDataContext, bool showLists)
        {
            List<String> list = new List<String>();
            list.Add(NoneString);
            if (addDefault)
            {
                list.Add(DefaultString);
            }

            if (addDataContext)
            {
                list.Add(DataContextString);
            }

            if (context != null && dataSource != null)
            {
                PropertyDescriptorCollection pdc = context[dataSource, dataMember].GetItemProperties();
                if (pdc != null)
                {
                    AddPropertyList(context, dataSource, dataMember, list, pdc, null, showLists, new List<Type>());
                }
            }
            return list;
        }

        /// <summary>
        /// With showLists false, list members are skipped entirely. With showLists true, only list
        /// members are added, but non-list members are still descended into. For example, a
        /// Customer object holding an Orders list adds "Customer.Orders" but not "Customer".
        /// </summary>
        private static void AddPropertyList(BindingContext context, Object dataSource, string dataMember, List<String> propertyList, PropertyDescriptorCollection pdc, string bindingPath, bool showLists, List<Type> visitedTypes)
        {
            for (int i = 0; i < pdc.Count; i++)
            {
                bool isList = IsListMember(pdc[i]);
                if (isList && !showLists)
                    continue;

                string memberPath = String.IsNullOrEmpty(bindingPath) ? pdc[i].Name : bindingPath + "." + pdc[i].Name;
                if (!showLists || isList)
                {
                    propertyList.Add(memberPath);
                }

                // Only non-string reference types are descended into, building dotted paths such
                // as "Address.City". A type already on the current path is not descended into
                // again, so properties that refer back to their own type stop there.
                if (!isList && pdc[i].PropertyType != typeof(string) && !pdc[i].PropertyType.IsValueType
                    && !visitedTypes.Contains(pdc[i].PropertyType))
                {
                    // The BindingContext lookup is relative to dataSource, so dataMember is
                    // prefixed here. The added entries stay relative to dataMember: with
                    // dataMember "Customers" and memberPath "Address", the lookup uses
                    // "Customers.Address" while the entry is "Address".
                    string lookupPath = String.IsNullOrEmpty(dataMember) ? memberPath : dataMember + "." + memberPath;
                    PropertyDescriptorCollection pdi = context[dataSource, lookupPath].GetItemProperties();
                    if (pdi != null && pdi.Count > 0)
                    {
                        // The type is pushed before recursing and popped afterwards, so
                        // visitedTypes holds only the current chain of ancestors. Sibling
                        // properties of the same type are therefore each expanded. The root item
                        // type is never in the list, so a property of that type is expanded one
                        // level.
                        visitedTypes.Add(pdc[i].PropertyType);
                        AddPropertyList(context, dataSource, dataMember, propertyList, pdi, memberPath, showLists, visitedTypes);
                        visitedTypes.RemoveAt(visitedTypes.Count - 1);
                    }
                }
            }
        }

        /// <summary>
        /// byte[] implements IList, but this check classes it as a plain value rather than a list.
        /// </summary>
        private static bool IsListMember(PropertyDescriptor property)
        {
            if (typeof(byte[]).IsAssignableFrom(property.PropertyType))
                return false;

            return typeof(System.Collections.IList).IsAssignableFrom(property.PropertyType);
        }

        /// <summary>
        /// Only null or "(None)", compared case-insensitively, count as none. An empty string does
        /// not; IsDataMemberDefault treats it as the default.
        /// </summary>
        public static bool IsDataMemberNone(string dataMember)
        {
            return dataMember == null ||
                String.Compare(dataMember, ElementBindingHelper.NoneString, true, CultureInfo.CurrentCulture) == 0;
        }

        public static bool IsDataMemberDefault(string dataMember)
        {
            return dataMember == "" ||
                String.Compare(dataMember, ElementBindingHelper.DefaultString, true, CultureInfo.CurrentCulture) == 0;
        }

        #region Element Bindings

        /// <summary>
        /// Returns the declared type of the public indexer that takes one string. Returns null when
        /// bindings is null or has no such indexer.
        /// </summary>
        public static Type GetElementBindingType(object bindings)
        {
            if (bindings != null)
            {
                PropertyInfo pi = bindings.GetType().GetProperty("Item", new Type[] { typeof(string) });
                if (pi != null)
                    return pi.PropertyType;
            }
            return null;
        }

        /// <summary>
        /// The binding type must have a constructor taking (string, string, DataSourceUpdateMode,
        /// object, bool, string), and the arguments are passed in that order. Returns null when no
        /// indexer type is found. The new binding is not added to the collection; pass it to
        /// AddElementBinding for that.
        /// </summary>
        public static object CreateElementBinding(System.IServiceProvider serviceProvider, System.Windows.Forms.BaseCollection bindings, string propertyName, string dataMember, System.Windows.Forms.DataSourceUpdateMode dataSourceUpdateMode, object nullValue, bool formattingEnabled, string formatString)
        {
            Type bindingType = ElementBindingHelper.GetElementBindingType(bindings);
            if (bindingType != null)
            {
                object elementBinding = System.ComponentModel.TypeDescriptor.CreateInstance(
                    serviceProvider,
                    bindingType,
                    new Type[]
                    {
                        typeof(string),
                        typeof(string),
                        typeof(DataSourceUpdateMode),
                        typeof(object),
                        typeof(bool),
                        typeof(string)
                    },
                    new object[] 
                    {
                        propertyName,
                        dataMember,
                        dataSourceUpdateMode,
                        nullValue,
                        formattingEnabled,
                        formatString
                    });

                return elementBinding;
            }
            return null;
        }

        public static void ClearElementBindings(System.Windows.Forms.BaseCollection bindings)
        {
            bindings.GetType().InvokeMember("Clear",
                BindingFlags.Instance | BindingFlags.Public | BindingFlags.InvokeMethod,
                    null, bindings, null);
        }

        public static void AddElementBinding(System.Windows.Forms.BaseCollection bindings, object elementBinding)
        {
            bindings.GetType().InvokeMember("Add",
                BindingFlags.Instance | BindingFlags.Public | BindingFlags.InvokeMethod,
                    null, bindings, new object[] { elementBinding });
        }

        /// <summary>
        /// Reads the string indexer with propertyName. Returns null when bindings is null or has no
        /// string indexer.
        /// </summary>
        public static object GetElementBinding(object bindings, string propertyName)
        {
            if (bindings != null)
            {
                PropertyInfo pi = bindings.GetType().GetProperty("Item", new Type[] { typeof(string) });
                if (pi != null)
                    return pi.GetValue(bindings, new object[] { propertyName });
            }
            return null;
        }

        #endregion

    }

    #endregion
}
