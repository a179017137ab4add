/*
 * Classifies a calendar day as normal, actual, Saturday or Sunday. Normal is 0, which is the
 * enum's default value.
 */
using Renvaren.Controls.OutlookControls;
using System.Drawing.Design;
using System.Drawing.Drawing2D;

using Renvaren.TouchGestures;
using Renvaren.UIElements;
using Renvaren.Data;
using Renvaren.UIElements.Controls;
using Renvaren.UIElements.Internals;
using Renvaren.UIElements.Effects;

using Renvaren.Drawing;

namespace Renvaren.UIElements
{
	public enum SpecialDayType { Normal, Actual, Saturday, Sunday }
	 
}
