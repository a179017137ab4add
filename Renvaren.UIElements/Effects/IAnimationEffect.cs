/*
 * Contract for an animation effect. OnInit receives a Graphics, an area, and a source and a
 * destination VirtualBitmap. PrepareScene takes an integer percentage, and both methods return a
 * bool.
 */
using System.Drawing;
using System.Drawing.Drawing2D;



using Renvaren.UIElements.Internals;
using Renvaren.UIElements.Controls;
using Renvaren.ComponentModel;

using Renvaren.ComponentModel.XmlSerialization;
using Renvaren.UIElements;
using Renvaren.UIElements.Properties;

using Renvaren.Drawing;

namespace Renvaren.UIElements.Effects
{ 
	public interface IAnimationEffect
	{ 
		bool OnInit(Graphics g, Rectangle rect, VirtualBitmap src, VirtualBitmap dst);
		bool PrepareScene(int perc);  		
	}
}
