/*
 * Byte codes for cached drawing items. Each triangle value (17, 33, 65, 129) has the Bitmap bit 1
 * set plus one higher bit.
 */
using System.Drawing;

using Renvaren.Drawing;

namespace Renvaren.UIElements.Internals
{ 
	internal enum CacheItemType : byte
	{ 
		Undefined = 0,
		Bitmap = 1,
		CornerRegion = 2,
		CornerBitmap = 4,
		TriangleLeft = 17,
		TriangleRight = 33,
		TriangleUp = 65,
		TriangleDown = 129,
	}
}
