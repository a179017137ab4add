using Renvaren.ComponentModel;

namespace Renvaren.UIElements
{
	/// <summary>
	/// Represents the method that handles the item event
	/// </summary>
	public delegate void UIOptionItemEventHandler(object sender, UIOptionItemEventArgs e);
}
