/*
 * Delegates for list view template action events and for template selection events, each taking
 * the sender and its own event-args type.
 */
using System.Drawing.Drawing2D;
using System.Windows.Forms;

using Renvaren.Controls.OutlookControls;
using Renvaren.ComponentModel;
using Renvaren.ComponentModel.XmlSerialization;
using Renvaren.Data;
using Renvaren.Input;
using Renvaren.TouchGestures;

using Renvaren.Drawing;

namespace Renvaren.UIElements
{
	public delegate void UIListViewTemplateActionEventHandler(object sender, UIListViewTemplateActionEventArgs e);

	public delegate void SelectTemplateEventHandler(object sender, SelectTemplateEventArgs e);
}
