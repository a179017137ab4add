using Renvaren.Input;

namespace Renvaren.UIElements
{
	/// <summary>
	/// Represents the method that handles the OnSelectionChanged event
	/// </summary>
	public delegate void UIOptionViewSelectionEventHandler(object sender, UIOptionViewSelectionEventArgs e);
}
