/*
 * Byte-sized bit flags for a bar item's pressed, disabled, hidden, auto-check and check states.
 */
using System;
using System.Drawing.Drawing2D;

using Renvaren.ComponentModel;
using Renvaren.ComponentModel.ControlDataSource;
using Renvaren.ComponentModel.XmlSerialization;
using Renvaren.Data;
using Renvaren.Input;

using Renvaren.Controls.OutlookControls;
using Renvaren.UIElements.Controls;

using Renvaren.UIElements.Internals;
using Renvaren.UIElements.Themes;
using Renvaren.UIElements.Properties;

using Renvaren.UIElements.Effects;
using Renvaren.Drawing;

namespace Renvaren.UIElements
{ 
	[Flags]
	internal enum UIBarItemFlags : byte
	{
		Pressed = 0x01,
		Disabled = 0x02,
		Hidden = 0x04,
		/// <summary>
		/// Next free bit is 0x20.
		/// </summary>
		AutoCheck = 0x08,
		/// <summary>
		/// The five flags use the low five bits of the byte, so three bits are left.
		/// </summary>
		Check = 0x10,
	} 
}
