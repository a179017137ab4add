using System;
using System.Collections.ObjectModel;
using System.Drawing;

namespace Renvaren.UIElements
{
	/// <summary>
	/// The buttons of a <see cref="UITextBox"/>. Each added button becomes a template of the text
	/// box; its clicks, repaints and layout or visibility changes are passed on as the collection's
	/// events (change events can be suspended while the text box moves the buttons itself).
	/// </summary>
	public class UITextBoxButtonCollection : Collection<UITextBoxButton>
	{
		readonly UITextBox m_owner;

		public UITextBoxButtonCollection(UITextBox owner) { m_owner = owner; }

		public event UITextBoxButtonEventHandler Inserted, Removed, Cleared, Changed, Invalidated, Click;

		/// <summary>While true, Changed is not raised.</summary>
		public bool SuspendChangeEvents { get; set; }

		public void Scale(SizeF factor)
		{
			foreach (UITextBoxButton b in this)
				b.Scale(factor);
		}

		void Raise(UITextBoxButtonEventHandler handler, UITextBoxButton button)
		{
			if (handler != null)
				handler(this, new UITextBoxButtonEventArgs(button, button == null ? -1 : IndexOf(button)));
		}

		void OnClick(object sender, UIMouseEventArgs e) { Raise(Click, (UITextBoxButton)sender); }
		void OnInvalidated(object sender, UIInvalidateEventArgs e) { Raise(Invalidated, (UITextBoxButton)sender); }
		void OnChanged(object sender, EventArgs e) { if (!SuspendChangeEvents) Raise(Changed, (UITextBoxButton)sender); }

		void Hook(UITextBoxButton b, bool on)
		{
			if (on)
			{
				b.RegisterAsTemplate(m_owner);
				b.Click += OnClick; b.Invalidated += OnInvalidated; b.LayoutChanged += OnChanged; b.VisibleChanged += OnChanged;
			}
			else
			{
				b.Click -= OnClick; b.Invalidated -= OnInvalidated; b.LayoutChanged -= OnChanged; b.VisibleChanged -= OnChanged;
			}
		}

		protected override void InsertItem(int index, UITextBoxButton item)
		{
			base.InsertItem(index, item);
			Hook(item, true);
			Raise(Inserted, item);
		}

		protected override void SetItem(int index, UITextBoxButton item)
		{
			Hook(this[index], false);
			base.SetItem(index, item);
			Hook(item, true);
			Raise(Changed, item);
		}

		protected override void RemoveItem(int index)
		{
			UITextBoxButton item = this[index];
			Hook(item, false);
			base.RemoveItem(index);
			if (Removed != null) Removed(this, new UITextBoxButtonEventArgs(item, index));
		}

		protected override void ClearItems()
		{
			foreach (UITextBoxButton b in this) Hook(b, false);
			base.ClearItems();
			Raise(Cleared, null);
		}
	}
}
