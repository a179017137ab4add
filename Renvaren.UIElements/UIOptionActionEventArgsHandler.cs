using System.Drawing.Drawing2D;
using System.Resources;

using Renvaren.Controls.OutlookControls;
using Renvaren.Data;
using Renvaren.Input;
using Renvaren.ComponentModel;
using Renvaren.ComponentModel.ControlDataSource;
using Renvaren.ComponentModel.XmlSerialization;
using Renvaren.TouchGestures;

using Renvaren.UIElements.Themes;
using Renvaren.Drawing;

namespace Renvaren.UIElements
{
	/// <summary>
	/// Represents the method that will handle the UIOptionActionEvent event
	/// </summary>
	public delegate void UIOptionActionEventArgsHandler(object sender, UIOptionActionEventArgs e);
}
