/*
 * Declares the handler signature for brush events, which pass a UIBrushEventArgs along with the
 * sender.
 */
using System.Drawing.Design;
using Renvaren.ComponentModel.ControlDataSource;
using Renvaren.ComponentModel.XmlSerialization;
using Renvaren.Data;
using Renvaren.Input;

using Renvaren.UIElements.Themes;
using Renvaren.UIElements.Properties;


namespace Renvaren.UIElements
{
	public delegate void UIBrushEventHandler(object sender, UIBrushEventArgs e);
}
