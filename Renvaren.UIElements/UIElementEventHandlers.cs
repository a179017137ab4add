/*
 * Delegates for element, scroll, selected-index-changed and selected-index-changing events, each
 * taking the sender and its own event-args type. Also enums for the combo box style and for when a
 * text box shows its default text.
 */
using System.Windows.Forms;
using System.Resources;

using Renvaren.ComponentModel;
using Renvaren.ComponentModel.ControlDataSource;
using Renvaren.ComponentModel.IDEIntegration;
using Renvaren.ComponentModel.XmlSerialization;
using Renvaren.Data;
using Renvaren.Input;

using Renvaren.UIElements.Themes;
using Renvaren.UIElements.Controls;
using Renvaren.Utilities;

using Renvaren.Controls.OutlookControls;
using Renvaren.UIElements.Design.Behavior;
using Renvaren.TouchGestures;

namespace Renvaren.UIElements
{
	public delegate void UIElementEventHandler(object sender, UIElementEventArgs e);

	public delegate void UIScrollEventHandler(object sender, UIScrollEventArgs e);

	public delegate void SelectedIndexChangedEventHandler(object sender, SelectedIndexChangedEventArgs e);

	public delegate void SelectedIndexChangingEventHandler(object sender, SelectedIndexChangingEventArgs e);

	 
	/// <summary>
	/// DropDown starts at 1, so the enum's default value 0 matches neither style.
	/// </summary>
	public enum UIComboBoxStyle { DropDown = 1, DropDownList = 2 }

	 
	/// <summary>
	/// UnlessFocused is 0 and is the default value.
	/// </summary>
	public enum UITextBoxDefaultTextVisibleMode { UnlessFocused, UnlessEditing }
}
