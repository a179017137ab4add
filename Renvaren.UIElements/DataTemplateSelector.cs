namespace Renvaren.UIElements
{
	using System;
	using System.ComponentModel;
	using System.Drawing.Design;
	
	/// <summary>
	/// DataTemplateSelector is used for user selection of templates in ListView
	/// </summary>
	public class DataTemplateSelector : System.ComponentModel.Component
	{
		/// <summary>
		/// Creates new instance of DataTemplateSelector
		/// </summary>
		public DataTemplateSelector()
		{
		}

		/// <summary>
		/// Generates the SelectTemplate event and returns a designated UIControl from the SelectTemplateEventArgs.
		/// </summary>
		/// <param name="container">The container of ListBox</param>
		/// <param name="item">Owning ListBox item</param>
		/// <param name="itemIndex">Relative index of item in ListBox</param>
		/// <returns>UIControel template for ListBox item</returns>
		public UIControl SelectTemplate(UIBaseListView container, object item, int itemIndex)
		{
			// The template starts as null, and it stays null when no handler is attached or no
			// handler sets one, so callers must handle a null result.
			SelectTemplateEventArgs args = new SelectTemplateEventArgs(container, item, itemIndex);
			OnSelectTemplate(args);
			return args.UIControl;
		}

		/// <summary>
		/// Raises the SelectTemplate event. This method is called whenever a ListBox item needs a template.
		/// </summary>
		/// <param name="e">An SelectTemplateEventArgs containing the event data</param>
		protected virtual void OnSelectTemplate(SelectTemplateEventArgs e)
		{
			// With several handlers attached, they all see the same args, and the last one to set
			// UIControl wins.
			if (SelectTamplate != null)
				SelectTamplate(this, e);
		}
	
		/// <summary>
		/// SelectTemplate event is raised by SelectTemplate method and adds the correct UIControl templates to ListBox items. 
		/// </summary>
		public event SelectTemplateEventHandler SelectTamplate;
	}
	
	/// <summary>
	/// Provides a data selector for renvaren DataUIListBox
	/// </summary>
	public class SelectTemplateEventArgs : System.EventArgs
	{
		private UIBaseListView m_container;
		private object m_item;
		private int m_itemIndex;
		private UIControl m_UIControl;

		/// <summary>
		/// Creates new instance of SelectTemplateEventArgs
		/// </summary>
		/// <param name="container">The container of ListBox</param>
		/// <param name="item">Owning ListBox item</param>
		/// <param name="itemIndex">Relative index of item in ListBox</param>
		public SelectTemplateEventArgs(UIBaseListView container, object item, int itemIndex)
		{
			this.m_container = container;
			this.m_item = item;
			this.m_itemIndex = itemIndex;
			// Null means no template has been chosen yet; a SelectTamplate handler fills this in.
			this.m_UIControl = null;
		}

		/// <summary>
		/// Access to the container of ListBox
		/// </summary>
		public UIBaseListView Container
		{
			get { return m_container; }
		}

		/// <summary>
		/// Access to the owning ListBox item
		/// </summary>
		public object Item
		{
			get { return m_item; }
		}
		
		/// <summary>
		/// Access to the relative index of item in ListBox
		/// </summary>
		public int ItemIndex
		{
			get { return m_itemIndex; }
		}

		/// <summary>
		/// Access to the UIControl template for ListBox item.
		/// </summary>
		public UIControl UIControl
		{
			get { return m_UIControl; }
			set { m_UIControl = value; }
		}
	}
}
