/*
 * Declares the handler signature for text events raised by UI elements. Handlers receive the
 * sender and a UITextEventArgs with the event's data.
 */
using System.Resources;

using Renvaren.UIElements.Controls;
using System.Windows.Forms;
using Renvaren.ComponentModel;
using Renvaren.ComponentModel.ControlDataSource;
using Renvaren.ComponentModel.XmlSerialization;
using Renvaren.Controls.OutlookControls;
using Renvaren.Data;
using Renvaren.Input;

using Renvaren.UIElements.ComponentModel;
using Renvaren.UIElements.Properties;
using Renvaren.UIElements.Effects;
using Renvaren.UIElements.Internals;
using Renvaren.UIElements.Themes;

using System.Drawing.Drawing2D;
using Renvaren.TouchGestures;

namespace Renvaren.UIElements
{
	public delegate void UITextEventHandler(object sender, UITextEventArgs e);
}
