/*
 * Bit flags for a control's internal int state, one bit each for drawing, mouse-down, capture,
 * key-down, scroll DC, touch-move testing and back-buffer painting.
 */
using System.Drawing.Drawing2D;
using System.Drawing.Design;

using Renvaren.UIElements.Effects;
using Renvaren.UIElements.Internals;
using Renvaren.UIElements.Controls;
using Renvaren.ComponentModel;
using Renvaren.ComponentModel.XmlSerialization;
using Renvaren.TouchGestures;

namespace Renvaren.UIElements.Controls
{
	internal enum ControlInternalFlags : int
	{
		IsDrawing = 0x00000001,
		MouseIsDown = 0x00000002,
		HasCapture = 0x00000004,
		KeyDown = 0x00000008,
		ScrollDCDisabled = 0x00000010,
		/// <summary>
		/// Next free bit is 0x80.
		/// </summary>
		TouchMoveTested = 0x00000020,
		/// <summary>
		/// This is the highest bit in use; each flag must keep its own single bit so that tests on
		/// one flag do not pick up another.
		/// </summary>
		InBackBufferPaint = 0x00000040,
	}
}
