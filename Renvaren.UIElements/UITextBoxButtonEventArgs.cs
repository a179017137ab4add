/*
 * Carries a text-box button and its index to handlers; Button exposes it as its base UIButton
 * type.
 */
using System;

namespace Renvaren.UIElements
{
	public class UITextBoxButtonEventArgs
	{
		private UITextBoxButton m_button = null;
		private	int	m_index = -1;

		public UITextBoxButtonEventArgs(UITextBoxButton button, int index)
		{
			m_button = button;
			m_index = index;		
		}

		public UIButton Button
		{
			get{return m_button;}
		}

		public	int	Index
		{
			get{return m_index;}
		}
	}
}
