/*
 * Choices for when a text box lets its text be selected, and for how it changes the casing of
 * typed characters.
 */
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using Renvaren.ComponentModel;
using Renvaren.ComponentModel.ControlDataSource;
using Renvaren.ComponentModel.XmlSerialization;
using Renvaren.Controls.OutlookControls;
using Renvaren.Data;
using Renvaren.Input;

using Renvaren.UIElements.Controls;
using Renvaren.UIElements.Themes;
using Renvaren.UIElements.Properties;

using Renvaren.UIElements.Effects;
using Renvaren.UIElements.Internals;

using Renvaren.Drawing;

namespace Renvaren.UIElements
{
	/// <summary>
	/// None is an alias for Never (0), so the two names compare equal.
	/// </summary>
	public enum UITextBoxSelectionMode { Never, AutoOff, DoubleClick, Always, None = Never }
	public enum UITextBoxCharacterCasing { Normal, Upper, Lower, Numeric }
}
