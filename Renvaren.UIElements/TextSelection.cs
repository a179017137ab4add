/*
 * Holds one highlighted text range and the brushes used to draw its text and background.
 */
using System.Drawing;

namespace Renvaren.UIElements
{
	internal struct TextSelection
	{
		public TextSelection(SolidBrush selectedBrush)
		{
			ForeBrush = null;
			BackBrush = null;
			Length = 0;
			StartIndex = -1;
		}
		
		public TextSelection(int start, int len, SolidBrush selectedBrush, SolidBrush selectedBackBrush)
		{
			StartIndex = start;
			Length = len;
			ForeBrush = selectedBrush;
			BackBrush = selectedBackBrush;
		}
		
		public SolidBrush		ForeBrush;
		public SolidBrush		BackBrush;
		/// <summary>
		/// Empty marks no selection: StartIndex -1, Length 0 and null brushes.
		/// </summary>
		public static TextSelection Empty = new TextSelection(null); 
		public int				Length;
		public int				StartIndex;
	}
}
