/*
 * Declares the handler signature for text box button events, taking the sender and a
 * UITextBoxButtonEventArgs.
 */
using System.Drawing.Drawing2D;
using System.Windows.Forms;

using Renvaren.ComponentModel;
using Renvaren.ComponentModel.XmlSerialization;
using Renvaren.Controls.OutlookControls;
using Renvaren.Input;
using Renvaren.TouchGestures;

using Renvaren.Drawing;

namespace Renvaren.UIElements
{ 
	public delegate void UITextBoxButtonEventHandler(object sender, UITextBoxButtonEventArgs e);
}
