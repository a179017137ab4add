/*
 * Plain enums. TextProperty picks text attributes as separate bits that can be combined with
 * bitwise or. The Design.Behavior enums number grab handle positions, selection border sides,
 * scrollbar hit regions and scrollbar orientation.
 */
using System.Drawing;
using System.ComponentModel.Design;
using Renvaren.UIElements.Design.Behavior;

namespace Renvaren.UIElements
{
	public enum TextProperty
	{
		None = 0x0,
		Font = 0x1,
		ForeColor = 0x2,
		ShadowForeColor = 0x4,
		/// <summary>
		/// 0xfffffff sets the low 28 bits, so All covers Font, ForeColor and ShadowForeColor and
		/// any bit added below bit 28.
		/// </summary>
		All = 0xfffffff
	}

	 
}

namespace Renvaren.UIElements.Design.Behavior
{
	 
	public enum GrabHandlePosition
	{ 
	    TopLeft = 0,
        TopCenter = 1,
        TopRight = 2,
        BottomLeft = 3,
        BottomCenter = 4,
        BottomRight = 5,
        MiddleLeft = 6,
        MiddleRight = 7        
    }

    
	 
	public enum SelectionBorderGlyphType
	{
        Top = 0,
        Bottom = 1,
        Left = 2,
        Right = 3,
        Body = 4,
    }

      
    public enum ScrollbarHitRegion
	{
        /// <summary>
        /// None is 0, so a default-initialised value means no part of the scrollbar was hit.
        /// </summary>
        None = 0,
        LeftUpArrow = 1,
        RightDownArrow = 2,
        TrackLow = 3,
        TrackHigh = 4,
        Thumb = 5,
    }

    
    public enum ScrollbarGlyphType
	{
        Vertical = 0,
        Horizontal = 1,
    }
}
