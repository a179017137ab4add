using Renvaren.Data;
using Renvaren.UIElements.Themes;

using Renvaren.Drawing;
using System.Drawing;

namespace Renvaren.UIElements
{
	/// <summary>
	/// Handler raised when an element asks to be redrawn.
	/// </summary>
	public delegate void UIInvalidateEventHandler(object sender, UIInvalidateEventArgs e);

	 
	/// <summary>
	/// Unlike the usual paint handler, this one also receives the rectangle to paint.
	/// </summary>
	public delegate void UIPaintEventHandler(object sender, UIPaintEventArgs e, System.Drawing.Rectangle rect);

	 

	
}
