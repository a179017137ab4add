/*
 * Spin-change event delegate, plus choices for where up/down buttons are placed and which order
 * they appear in.
 */
using System.Drawing.Drawing2D;

using Renvaren.ComponentModel;
using Renvaren.ComponentModel.XmlSerialization;
using Renvaren.Data;
using Renvaren.Input;
using Renvaren.TouchGestures;

using Renvaren.UIElements.Controls;
using Renvaren.UIElements.Effects;
using Renvaren.UIElements.Internals;
using Renvaren.UIElements.Themes;

using Renvaren.UIElements.Properties;
using Renvaren.Controls.OutlookControls;


using Renvaren.Drawing;

namespace Renvaren.UIElements
{
	public delegate void UISpinChangedEventHandler(object sender, UISpinChangedEventArgs e);

	/// <summary>
	/// None is last (6), so the default value 0 places the buttons on the right.
	/// </summary>
	public enum UpDownAlignment { Right, Left, HorizontalSplit, Up, Down, VerticalSplit, None }
	public enum UpDownStyle { UpDown, DownUp }
}
