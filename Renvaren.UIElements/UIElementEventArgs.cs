namespace Renvaren.UIElements
{
	#region class UIElementEventArgs
	/// <summary>
	/// Provides data for the UIElements events
	/// </summary>
	public class UIElementEventArgs
	{
		UIElement	m_element;
		/// <summary>
		/// Initializes a new instance of the <see cref="UIElementEventArgs"/> class.<overloads>Provides data for the UIElements events</overloads>
		/// </summary>
		public UIElementEventArgs(UIElement element)
		{
			// The element is stored as given; null is accepted and returned by Element.
			m_element = element;
		}

		/// <summary>
		/// Gets the affected element.
		/// </summary>
		/// <value>The element.</value>
		public UIElement Element
		{
			get { return m_element; }
		}
	}
	#endregion
}
