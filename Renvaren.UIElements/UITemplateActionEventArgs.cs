using Renvaren.ComponentModel.ControlDataSource;
using Renvaren.UIElements.Themes;



namespace Renvaren.UIElements
{
	/// <summary>
	/// Represents the method that handles the automatic action triggered by an option item
	/// </summary>
	public delegate void UITemplateActionEventHandler(object sender, UITemplateActionEventArgs e);
}
