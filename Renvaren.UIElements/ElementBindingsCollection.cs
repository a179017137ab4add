using System;

namespace Renvaren.UIElements
{
	using System.Collections;
	using System.ComponentModel;
	using System.Globalization;
	using System.Windows.Forms;
	using Renvaren.UIElements.Design.Binding;

	/// <summary>
	/// Represents binding of properties included in IBindableElement
	/// and properties of the control's data source.
	/// </summary>
	[Editor(typeof(ElementBindingsEditor), typeof(System.Drawing.Design.UITypeEditor))]
	[TypeConverter(typeof(ElementBindingsConverter))]
	public class ElementBindingsCollection : BaseCollection
	{
		private IBindableElement m_bindableElement;
		private ArrayList m_list;
		private DataSourceUpdateMode m_defaultDataSourceUpdateMode = ElementBinding.DefaultDataSourceUpdateMode;

		/// <summary>
		/// Initializes a new instance of the <see cref="ElementBindingsCollection"/> class
		/// and binds this collection to the passed <see cref="IBindableElement"/>.
		/// </summary>
		/// <param name="element">An object implementing IBindableElement</param>
		/// <remarks>
		/// <b>Notes to Implementers:</b>  You should call this constructor from
		/// the constructor of your IBindableElement.
		/// </remarks>
		public ElementBindingsCollection(IBindableElement element)
		{
			m_bindableElement = element;
		}

		/// <summary>
		/// Adds a data binding to the collection.
		/// </summary>
		/// <param name="binding">The data binding to be added.</param>
		/// <exception cref="System.ArgumentException">
		/// <list type="number">
		/// <item>Specified <see cref="ElementBinding"/> cannot participate in this collection (already assigned to different one).</item>
		/// </list>
		/// </exception>
		public void Add(ElementBinding binding)
		{
			// The same argument object goes to both Changing and Changed. If AddCore throws,
			// Changed is not raised.
			CollectionChangeEventArgs changeEvtArg =
			  new CollectionChangeEventArgs(CollectionChangeAction.Add, binding);
			OnCollectionChanging(changeEvtArg);
			AddCore(binding);
			OnCollectionChanged(changeEvtArg);
		}

		/// <summary>
		/// Adds a binding to the collection using specified binding values.
		/// </summary>
		/// <param name="propertyName">A name of an IBindableElement property to bind.</param>
		/// <param name="dataMember">Binding expression identifying a data member within data source.</param>
		/// <exception cref="System.ArgumentException">
		/// <list type="number">
		/// <item>Specified <see cref="ElementBinding"/> cannot participate in this collection (already assigned to different one).</item>
		/// </list>
		/// </exception>
		public void Add(string propertyName, string dataMember)
		{
			// Uses the collection's current default update mode. Changing that default later does
			// not affect bindings already added.
			Add(new ElementBinding(propertyName, dataMember, DefaultDataSourceUpdateMode, false));
		}

		public void Add(string propertyName, string dataMember, DataSourceUpdateMode updateMode)
		{
			Add(new ElementBinding(propertyName, dataMember, updateMode, false));
		}

		public void Add(string propertyName, string dataMember, IElementBindingValueConverter converter)
		{
			Add(new ElementBinding(propertyName, dataMember, DefaultDataSourceUpdateMode,
					null, false, string.Empty, converter, null, null));
		}

		/// <summary>
		/// Clears all simple-bound bindings from the collection.
		/// </summary>
		public void Clear()
		{
			CollectionChangeEventArgs changeEvtArg =
					  new CollectionChangeEventArgs(CollectionChangeAction.Refresh, null);
			OnCollectionChanging(changeEvtArg);
			ClearCore();
			OnCollectionChanged(changeEvtArg);
		}

		/// <summary>
		/// Removes the specified binding from the collection.
		/// </summary>
		/// <param name="binding"><see cref="ElementBinding"/> to be removed.</param>
		/// <exception cref="System.ArgumentException">The passed <see cref="ElementBinding"/> does not belong to this collection</exception>
		public void Remove(ElementBinding binding)
		{
			CollectionChangeEventArgs changeEvtArg =
			  new CollectionChangeEventArgs(CollectionChangeAction.Remove, binding);
			OnCollectionChanging(changeEvtArg);
			RemoveCore(binding);
			OnCollectionChanged(changeEvtArg);
		}

		/// <summary>
		/// Removes the specified binding from the collection.
		/// </summary>
		/// <param name="propertyName">Name of property whose binding is to be removed.</param>
		public void Remove(string propertyName)
		{
			ElementBinding dataBinding = this[propertyName];
			// An unknown name does nothing and raises no events.
			if (dataBinding != null)
				Remove(dataBinding);
		}

		/// <summary>
		/// Removes the binding at the given index.
		/// </summary>
		/// <param name="index">The index of the binding to be removed.</param>
		/// <exception cref="ArgumentOutOfRangeException">The index parameter is less than zero or greater than or equal to the number of bindings in the collection.</exception>
		public void RemoveAt(int index)
		{
			Remove(this[index]);
		}

		/// <summary>
		/// Adds a data binding to the collection. This method is the main implementation
		/// of the Add method.
		/// </summary>
		/// <param name="dataBinding">The data binding to be added.</param>
		/// <exception cref="System.ArgumentException">
		/// <list type="number">
		/// <item>Specified <see cref="ElementBinding"/> cannot participate in this collection (already assigned to different one).</item>
		/// </list>
		/// </exception>
		protected virtual void AddCore(ElementBinding dataBinding)
		{
			if (dataBinding == null)
				throw new ArgumentNullException("dataBinding");
			// Rejected if already attached to this collection's element, or to any element at all.
			if (dataBinding.BindableElement == this.BindableElement)
				throw new ArgumentException("bindableElement already assigned");
			if (dataBinding.BindableElement != null)
				throw new ArgumentException("bindableComponent already assigned to different ElementBindingsCollection");

			// remove binding with the same property
			Remove(dataBinding.PropertyName);

			// add binding ...
			dataBinding.SetBindableElement(BindableElement);
			List.Add(dataBinding);
		}

		/// <summary>
		/// Removes the specified binding from the collection. This method is the
		/// main implementation of the Remove method.
		/// </summary>
		/// <param name="dataBinding">Data binding to be removed.</param>
		/// <exception cref="System.ArgumentException">The passed <see cref="ElementBinding"/> does not belong to this collection</exception>
		/// <remarks>
		/// For example, if you were using a <see cref="System.Windows.Forms.DataGrid"/>
		/// as an IBindableElement, then this is the method to override if you
		/// need to undo the bindings within the <see cref="System.Windows.Forms.DataGrid"/>.
		/// </remarks>
		protected virtual void RemoveCore(ElementBinding dataBinding)
		{
			// The Changing event has already been raised by the time this check runs.
			if (dataBinding.BindableElement != this.BindableElement)
				throw new ArgumentException("bindableElement does not belong this ElementBindingsCollection");
			// The binding is detached from its data source before it loses its element.
			dataBinding.BindTo(null);
			dataBinding.SetBindableElement(null);
			List.Remove(dataBinding);
		}

		/// <summary>
		/// Clears all data-bindings from the collection. This method is the
		/// main implementation of the Clear method.
		/// </summary>
		/// <remarks>
		/// For example, if you were using a <see cref="System.Windows.Forms.DataGrid"/>
		/// as an IBindableElement, then this is the method to override if you
		/// need to remove all columns from the DataGrid styles.
		/// </remarks>
		protected virtual void ClearCore()
		{
			// Each binding is detached from its data source and its element before the list is
			// emptied.
			for (int i = 0, cnt = Count; i < cnt; i++)
			{
				this[i].BindTo(null);
				this[i].SetBindableElement(null);
			}
			List.Clear();
		}

		/// <summary>
		/// Specifies the binding to be returned from the collection.
		/// </summary>
		/// <value>The <see cref="ElementBinding"/> to be returned from the collection at a given index.</value>
		public ElementBinding this[int index]
		{
			get { return (ElementBinding)List[index]; }
		}

		/// <summary>
		/// Specifies the binding to be returned from the collection.
		/// </summary>
		/// <value>The <see cref="ElementBinding"/> to be returned from the collection that bind the IBindableElement property called propertyName.</value>
		public ElementBinding this[string propertyName]
		{
			get
			{
				foreach (ElementBinding db in this)
				{
					// Matching ignores case. The first match is returned, or null if none.
					if (string.Equals(db.PropertyName, propertyName, StringComparison.OrdinalIgnoreCase))
						return db;
				}
				return null;
			}
		}

		/// <summary>
		/// List of insertable elements
		/// </summary>
		protected override ArrayList List
		{
			get
			{
				// Created on first access.
				if (m_list == null)
				{
					m_list = new ArrayList();
				}
				return m_list;
			}
		}

		/// <summary>
		/// Raised before any changes are made to the collection. This provides you
		/// with a chance to do any preprocessing or parameter validation.
		/// </summary>
		/// <seealso cref="CollectionChanged"/>
		public event CollectionChangeEventHandler CollectionChanging;

		/// <summary>
		/// A virtual method called before any changes are made to the collection. This
		/// provides you with a chance to do any preprocessing or parameter validation.
		/// </summary>
		/// <param name="e">Event arguments describing the change being made.</param>
		protected virtual void OnCollectionChanging(CollectionChangeEventArgs e)
		{
			if (CollectionChanging != null)
			{
				CollectionChanging(this, e);
			}
		}

		/// <summary>
		/// Raised after the collection has been changed. This provides you
		/// with a chance to prepare for the newly formed collection.
		/// </summary>
		/// <seealso cref="CollectionChanging"/>
		public event CollectionChangeEventHandler CollectionChanged;

		/// <summary>
		/// A virtual method called after the collection has been changed. This
		/// provides you with a chance to prepare for the newly formed collection.
		/// </summary>
		/// <param name="ccevent">CollectionChangeEventArgs describing the change being made.</param>
		protected virtual void OnCollectionChanged(CollectionChangeEventArgs ccevent)
		{
			if (CollectionChanged != null)
			{
				CollectionChanged(this, ccevent);
			}
		}

		/// <summary>
		/// Returns the <see cref="IBindableElement"/> to which this collection is bound.
		/// </summary>
		public IBindableElement BindableElement => m_bindableElement;

		/// <summary>
		/// Makes the bindings read current value from data source
		/// </summary>
		/// <param name="dataSource">data source</param>
		public void UpdateDataBindings(object dataSource)
		{
			// Every binding is rebound, including any whose property is already current.
			foreach (ElementBinding binding in this)
				binding.BindTo(dataSource);
		}

		public DataSourceUpdateMode DefaultDataSourceUpdateMode
		{
			get { return m_defaultDataSourceUpdateMode; }
			set { m_defaultDataSourceUpdateMode = value; }
		}

		internal void CheckDuplicates(ElementBinding binding)
		{
			// Bindings with an empty property name are never reported as duplicates.
			if (binding.PropertyName.Length == 0)
				return;

			for (int i = 0; i < this.Count; i++)
			{
				if (binding != this[i] &&
						this[i].PropertyName.Length > 0 &&
						string.Compare(binding.PropertyName, this[i].PropertyName, false, CultureInfo.InvariantCulture) == 0)
				{
					throw new ArgumentException(string.Format("This causes two bindings in the collection to bind to the same property " +
							"'{0}'.", binding.PropertyName), "binding");
				}
			}
		}
	}
}
