/*
 * A single float-to-float function that effect code can plug in.
 */
using Renvaren.Drawing;
namespace Renvaren.UIElements.Effects
{ 
	public interface IEffectMath
	{ 
		float Function ( float x);  		
	}
}
