using System;

namespace Renvaren.Drawing
{
	/// <summary>
	/// Text or image position in a rectangle: a horizontal part (Left, HCenter, Right) or-ed with a
	/// vertical part (Top, VCenter, Bottom). A missing part means centred.
	/// </summary>
	[Flags]
	public enum Alignment
	{
		Default = 0,
		HCenter = 0x01, Left = 0x02, Right = 0x04,
		VCenter = 0x08, Top = 0x10, Bottom = 0x20,
		/// <summary>Vertically centred on the text lines (list rows).</summary>
		ExVACenter = 0x40,
		Leading = Left, Middle = VCenter,
		TopLeft = Top | Left, TopCenter = Top | HCenter, TopRight = Top | Right,
		MiddleLeft = VCenter | Left, MiddleCenter = VCenter | HCenter, MiddleRight = VCenter | Right,
		BottomLeft = Bottom | Left, BottomCenter = Bottom | HCenter, BottomRight = Bottom | Right,
		LeftTop = TopLeft, LeftCenter = MiddleLeft, CenterLeft = MiddleLeft, LeftBottom = BottomLeft,
	}

	[Flags]
	public enum RoundedCornerStyles
	{
		None = 0,
		TopLeft = 1, TopRight = 2, BottomLeft = 4, BottomRight = 8,
		LeftTop = TopLeft, RightTop = TopRight, LeftBottom = BottomLeft, RightBottom = BottomRight,
		Top = TopLeft | TopRight, Bottom = BottomLeft | BottomRight, All = Top | Bottom,
	}

	/// <summary>Direction of a gradient fill (names as theme files write them).</summary>
	public enum FillDirection { Vertical, Horizontally, Down, BackwardDiagonal, LeftToRightGradient, TopToBottomGradient }

	[Flags]
	public enum DrawStringOptions { None = 0, NoWrap = 1, Clip = 2, Ellipsis = 4, Multiline = 8 }

	/// <summary>Corner quadrants, used as an index into CircleDraw.CalculateClipRegions.</summary>
	public enum RegionQuadrant { LeftTop, RightTop, RightBottom, LeftBottom }

	[Flags]
	public enum PixelFormatEx { None = 0, SupportsAlpha = 1 }
}
