/*
 * Declares the handler signature for mouse events raised by UI elements. Handlers receive the
 * sender and a UIMouseEventArgs instead of the Windows Forms mouse args.
 */
using System.Resources;
using System.Timers;
using System.Windows.Forms;

using Renvaren.UIElements;
using Renvaren.UIElements.Themes;
using Renvaren.TouchGestures;
using Renvaren.ComponentModel;
using Renvaren.ComponentModel.XmlSerialization;
using Renvaren.Data;

using Renvaren.Input;
using Renvaren.UIElements.Controls;
using Renvaren.Utilities;

using Renvaren.UIElements.Properties;
using Renvaren.TouchGestures.Controls;
using Renvaren.Controls.OutlookControls;
using Renvaren.ComponentModel.ControlDataSource;

using Renvaren.UIElements.Internals;
using Renvaren.Drawing;

namespace Renvaren.UIElements
{
	public delegate void UIMouseEventHandler(object sender, UIMouseEventArgs e);
}
