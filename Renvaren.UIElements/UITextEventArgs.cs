/*
 * Event data naming which text property changed; the shared All instance carries TextProperty.All.
 */
using System;

namespace Renvaren.UIElements {
	public class UITextEventArgs : EventArgs {
		TextProperty m_property = 0;

		public static readonly UITextEventArgs All = new UITextEventArgs(TextProperty.All);

		public UITextEventArgs(TextProperty type) {
			m_property = type;
		}

		public TextProperty Property {
			get {
				return m_property;
			}
		}
	}
}
