using System.Collections.Generic;
using System.Drawing;

namespace Renvaren.UIElements
{
	/// <summary>
	/// A colour with its label, or a named set of colours (ColorList) whose chosen member is Color.
	/// The list templates bind to ColorName, Color and ColorList.
	/// </summary>
	public class ColorObject
	{
		public static readonly ColorObject Empty = new ColorObject(null, Color.Empty);

		public ColorObject(string colorName, Color color) { ColorName = colorName; Color = color; }

		public ColorObject(string colorName, params Color[] colors) : this(colorName, colors[0]) { ColorList = new List<Color>(colors); }

		public string ColorName { get; set; }
		public Color Color { get; set; }
		public List<Color> ColorList { get; set; }
		public bool IsEmpty { get { return ColorName == null && Color.IsEmpty && ColorList == null; } }
		public override string ToString() { return ColorName ?? string.Empty; }
	}

	/// <summary>A list of colour objects, used as the data source of the colour pickers; with the built-in palettes.</summary>
	public class ColorList : List<ColorObject>
	{
		static ColorList s_colors, s_sets;

		static ColorObject Named(KnownColor c) { return new ColorObject(Color.FromKnownColor(c).Name, Color.FromKnownColor(c)); }

		/// <summary>The basic colours.</summary>
		public static ColorList DefaultColors
		{
			get
			{
				if (s_colors == null)
				{
					s_colors = new ColorList();
					foreach (KnownColor c in new KnownColor[] { KnownColor.Black, KnownColor.Gray, KnownColor.Silver, KnownColor.White, KnownColor.Maroon,
						KnownColor.Red, KnownColor.Orange, KnownColor.Yellow, KnownColor.Olive, KnownColor.Lime, KnownColor.Green, KnownColor.Teal,
						KnownColor.Aqua, KnownColor.Blue, KnownColor.Navy, KnownColor.Purple, KnownColor.Fuchsia, KnownColor.Pink, KnownColor.Brown })
						s_colors.Add(Named(c));
				}
				return s_colors;
			}
		}

		/// <summary>Named sets of shades.</summary>
		public static ColorList DefaultColorSets
		{
			get
			{
				if (s_sets == null)
				{
					s_sets = new ColorList();
					s_sets.Add(new ColorObject("Grays", Color.Black, Color.DimGray, Color.Gray, Color.Silver, Color.Gainsboro, Color.White));
					s_sets.Add(new ColorObject("Reds", Color.DarkRed, Color.Firebrick, Color.Red, Color.Tomato, Color.Salmon, Color.MistyRose));
					s_sets.Add(new ColorObject("Yellows", Color.DarkGoldenrod, Color.Orange, Color.Gold, Color.Yellow, Color.Khaki, Color.LightYellow));
					s_sets.Add(new ColorObject("Greens", Color.DarkGreen, Color.Green, Color.ForestGreen, Color.LimeGreen, Color.LightGreen, Color.Honeydew));
					s_sets.Add(new ColorObject("Blues", Color.Navy, Color.MediumBlue, Color.Blue, Color.DodgerBlue, Color.SkyBlue, Color.AliceBlue));
					s_sets.Add(new ColorObject("Purples", Color.Indigo, Color.Purple, Color.DarkViolet, Color.Orchid, Color.Plum, Color.Lavender));
				}
				return s_sets;
			}
		}
	}
}
