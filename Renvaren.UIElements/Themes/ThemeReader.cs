/*
 * Parses an XML theme file into a UITheme. Load reads the file into memory, seeds a name table
 * with system colors, then walks the document and hands "Defines", "ResourceImages", "Elements"
 * and "Element" nodes to the matching readers. Brushes, gradients, texts, styles and colors named
 * under "Defines" go into m_defines, and later values refer to them by name, so a define must
 * appear before anything that uses it. UIStyle.Load is given this reader and can call back into
 * the public Read, ReadGradient, ReadColor and ReadStyleValue methods, which all parse from the
 * shared XmlReader at its current position. Clear disposes the disposable defines.
 */
using System;
using System.Xml;
using System.IO;
using System.Drawing;
using System.Collections.Generic;

namespace Renvaren.UIElements.Themes
{
	internal class ThemeReader : IDisposable {
		
		/// <summary>
		/// Keyed by define name, holding Color, UIBrush, GradientColor, UIText or UIStyle values.
		/// Load replaces it with a new dictionary before parsing, and Clear sets it to null.
		/// </summary>
		internal Dictionary<string, object> m_defines = null; //defines for colors, brushes or texts
		UITheme m_theme = null;
		/// <summary>
		/// Set only while Load runs; every read method expects it to be positioned on the node it
		/// parses.
		/// </summary>
		XmlReader reader = null;

		/// <summary>
		/// Directory part of the loaded path, put in front of resource image sources.
		/// </summary>
		string m_folder;
		/// <summary>
		/// Set from the ScaleBorders attribute of "Elements". Load does not reset it, so a value
		/// from an earlier load stays until a new one is read.
		/// </summary>
		bool m_bScaleBorders = true;

		public ThemeReader(UITheme theme) {
			m_theme = theme;
		}

		public virtual void Dispose() {
			Clear();
		}

		/// <summary>
		/// Disposes each define value that implements IDisposable and then drops the table; the
		/// reader is only released here, since Load's using block closes it.
		/// </summary>
		public void Clear() {
			reader = null;

			if (m_defines != null) {
				foreach (object obj in m_defines.Values) {
					if (obj is IDisposable) {
						((IDisposable)obj).Dispose();				
					}
				}
				m_defines = null;
			}
		}

		/// <summary>
		/// Exposes the reader Load is walking; null outside Load.
		/// </summary>
		public XmlReader Xml {
			get {
				return reader;
			}
		}
	
		public void Load(string path) {
			using (FileStream fs = File.OpenRead(path)) {
				int length = (int)fs.Length;
				// The whole file is copied into a MemoryStream of the file's length before
				// parsing; an empty file returns here with the theme and defines untouched.
				if (length <= 0) {
					return;
				}
				using (MemoryStream ms = new MemoryStream()) {
					ms.SetLength(length);
					fs.Read(ms.GetBuffer(), 0, (int)ms.Length);
					fs.Close();

					using (XmlReader nreader = XmlReader.Create(ms)) {
						reader = nreader;

						Dictionary<object, UIStyle> styles = m_theme.Styles;

						// Only a backslash separates folders: C:\Themes\Blue.xml gives C:\Themes,
						// and a path with no backslash, or one only at index 0, gives an empty
						// folder.
						int i = path.LastIndexOf('\\');
						if (i > 0) {
							m_folder = path.Substring(0, i);
						}
						else {
							m_folder = "";
						}
						m_defines = new Dictionary<string, object>();
						// System color names go in first so theme colors can use them; a define
						// reusing one of these names makes Dictionary.Add throw ArgumentException.
						LoadSystemColors();

						while (reader.Read()) {
							switch (reader.NodeType) {
								case XmlNodeType.Element:
									if (reader.Name == "Element") {		// This is a UIElement
										string name = reader.GetAttribute("Name");
										if (name != null) {
											var newstyle = new UIStyle(m_theme);
											UIStyle style;
											// Style keys are the Name prefixed with
											// "Renvaren.UIElements.", e.g. Name="UIButton" gives
											// "Renvaren.UIElements.UIButton".
											styles.TryGetValue("Renvaren.UIElements." + name, out style);
											newstyle.Load(this);
											// An existing style with this key is replaced.
											styles["Renvaren.UIElements." + name] = newstyle;
											// The old style is disposed only after its replacement
											// has been loaded and stored under the same key.
											if (style != null) {
												style.Dispose();
											}
										}
									}
									else if (reader.Name == "Defines") {
										// An empty element has no end tag, so ReadDefines would
										// find no matching EndElement and would read on through
										// the following siblings.
										if (!reader.IsEmptyElement) {
											ReadDefines();
										}
									}
									else if (reader.Name == "ResourceImages") {
										if (!reader.IsEmptyElement) {
											ReadResourceImages();
										}
									}
									else if (reader.Name == "Elements") {
										// Only the attributes of "Elements" are read here; its
										// children are handled by the main loop. Brushes under
										// "Defines" that come before "Elements" are read with the
										// previous ScaleBorders setting.
										ReadGlobalSettings();
									}
									break;
							}
						}
						reader.Close();
						reader = null;
					}
				}
			}
		}

		public void ReadGlobalSettings() {
			// Other attributes are ignored. Any nonzero integer, e.g. "2", turns scaling on, and a
			// non-numeric value makes Convert.ToInt32 throw FormatException.
			while (reader.MoveToNextAttribute()) {
				switch (reader.Name) {
					case "ScaleBorders":
						m_bScaleBorders = Convert.ToInt32(reader.Value) == 0 ? false : true;
						break;
				}
			}
		}

		void ReadResourceImages() {
			// Depth of the section element; the loop ends at the first end tag at this depth or
			// shallower, which is the section's own closing tag.
			int depth = reader.Depth;

			m_theme.ResetResourceImages();
			while (reader.Read()) {
				switch (reader.NodeType) {
					case XmlNodeType.Element: {
						switch (reader.Name) {
							case "Image": {
								string name = reader.GetAttribute("Name");
								string source = reader.GetAttribute("Source");
								if (!string.IsNullOrEmpty(name) && !string.IsNullOrEmpty(source)) {
									// The Name must match an enum member's name exactly, from
									// RollerBkgnd up to but not including Last; names that match
									// nothing are skipped.
									for (ResourceImagesName imgName = ResourceImagesName.RollerBkgnd;
										imgName < ResourceImagesName.Last; imgName++) {
										if (name == imgName.ToString()) {
											string value = reader.GetAttribute("DPI");
											// DPI defaults to 96 and is used for both width and
											// height: DPI="192" gives Size(192, 192).
											int dpi = (string.IsNullOrEmpty(value)) ? 96 : Convert.ToInt32(value);
											m_theme.SetImage(imgName, m_folder + "\\" + source, new Size(dpi, dpi));
											break;
										}
									}
								}
								break;
							}
						}
						break;
					}
					case XmlNodeType.EndElement: {
						if (reader.Depth <= depth) {
							return;
						}
						break;
					}
				}
			}
		}

		void ReadDefines() {
			// Same depth bound as ReadResourceImages: reading stops at the closing tag of
			// "Defines".
			int depth = reader.Depth;
			
			while (reader.Read()) {
				switch (reader.NodeType) {
					case XmlNodeType.Element:
						string name = reader.Name;
						string dname = reader.GetAttribute("Name");
						// Children without a Name are skipped; continue resumes the outer read
						// loop. Unknown element names are ignored, and a Name that is already
						// present makes Add throw.
						if (string.IsNullOrEmpty(dname)) {
							continue;
						}
						switch (name) {
							case "Brush": {
								var brush = new UIBrush();
								Read(brush);
								m_defines.Add(dname, brush);
								break;
							}
							case "Gradient": {
								Renvaren.Drawing.GradientColor gradient = ReadGradient();
								m_defines.Add(dname, gradient);
								break;
							}
							case "Text": {
								var text = new UIText();
								Read(text);
								m_defines.Add(dname, text);
								break;
							}
							case "Element": {
								var style = new UIStyle(m_theme);
								style.Load(this);
								m_defines.Add(dname, style);
								break;
							}
							case "Color": {
								// A color define may be "#" hex or the name of an earlier color
								// define or system color; without a Value attribute ReadColor
								// receives null and throws.
								Color col = ReadColor(reader.GetAttribute("Value"));
								m_defines.Add(dname, col);
								break;
							}
						}
						break;
					case XmlNodeType.EndElement:
						if (reader.Depth <= depth) {
							return;
						}
						break;
				}
			}
		}

		public void Read(UIBrush brush) {
			// IsEmptyElement and Depth are captured before moving onto attributes, because on an
			// attribute node IsEmptyElement is false and Depth is one deeper, which would break
			// the end-of-element test below.
			bool isEmpty = reader.IsEmptyElement;
			object def;
			int depth = reader.Depth;
			
			// Attributes are applied in the order they appear in the element.
			while (reader.MoveToNextAttribute()) {	// 1., we load the attributes
				switch(reader.Name) {
					case "UseDefine":
						if (m_defines.TryGetValue(reader.Value, out def) && def is UIBrush) {
							brush.Copy((UIBrush)def);
						}
						break;
					case "BackColor":
						brush.BackColor = ReadColor(reader.Value);
						break;
					case "BorderColor":
						brush.BorderColor = ReadColor(reader.Value);
						break;
					case "BorderThickness":
						brush.BorderThickness = Convert.ToInt32(reader.Value);
						if (!m_bScaleBorders) {
							brush.m_internalFlags |= InternalBrushFlags.FixedBorder;
						}
						break;
					case "Gradient":
						string str = reader.Value;
						// A value starting with '#' becomes a one-color vertical gradient; any
						// other value must name a gradient define, and an unknown name leaves
						// Gradient unchanged.
						if (str[0] == '#') {
							brush.Gradient = new Renvaren.Drawing.GradientColor(ReadColor(str), Renvaren.Drawing.FillDirection.Vertical);
						}
						else if (m_defines.TryGetValue(str, out def) && def is Renvaren.Drawing.GradientColor) {
							brush.Gradient = new Renvaren.Drawing.GradientColor((Renvaren.Drawing.GradientColor)def);
						}
						break;
				}
			}

			if (!isEmpty) {
				// A nested Gradient or Image child is applied after the attributes; the loop
				// returns at the brush's own end tag.
				while (reader.Read()) {
					switch (reader.NodeType) {
						case XmlNodeType.Element: {
							switch (reader.Name) {
								case "Gradient": {	// 2., we can have a Gradient child in a Brush
									brush.Gradient = ReadGradient();
									break;
								}
								case "Image": {
									ReadImage(brush);
									break;
								}
							}
							break;
						}
						case XmlNodeType.EndElement: {
							if (reader.Depth <= depth) {
								return;
							}
							break;
						}
					}
				}
			}
		}

		/// <summary>
		/// "#" hex gives a solid brush, a brush define gives a new brush that copies it, and a
		/// gradient define gives a gradient brush; any other name returns null, and an empty string
		/// throws.
		/// </summary>
		public UIBrush GetDefineBrush(string value) {
			UIBrush brush = null;
			if (value[0] == '#') {
				brush = new UIBrush(ReadColor(value));
			}
			else {
				object def;
				if (m_defines.TryGetValue(value, out def)) {
					if (def is UIBrush) {
						brush = new UIBrush(0);
						brush.Copy((UIBrush)def);
					}
					else if (def is Renvaren.Drawing.GradientColor) {
						brush = new UIBrush((Renvaren.Drawing.GradientColor)def);
					}
				}
			}
			return brush;
		}

		/// <summary>
		/// "#" hex yields a text with only ForeColor set; only UIText defines resolve, and any
		/// other name returns null.
		/// </summary>
		public UIText GetDefineText(string value) {
			UIText text = null;
			if (value[0] == '#') {
				text = new UIText();
				text.ForeColor = ReadColor(value);
			}
			else {
				object def;
				if (m_defines.TryGetValue(value, out def)) {
					if (def is UIText) {
						text = new UIText();
						text.Copy((UIText)def);
					}
				}
			}
			return text;
		}

		/// <summary>
		/// UseDefine naming a gradient define takes precedence; otherwise VistaColor gives a
		/// one-color gradient; otherwise the full attribute set is read. GetAttribute does not move
		/// the reader, but the loop below does, and if the reader is already on an attribute it
		/// visits only the attributes that follow.
		/// </summary>
		public Renvaren.Drawing.GradientColor ReadGradient() {
			string str;
			str = reader.GetAttribute("UseDefine");
			object def;
			if (!string.IsNullOrEmpty(str) &&
				m_defines.TryGetValue(str, out def) && def is Renvaren.Drawing.GradientColor) {
				return new Renvaren.Drawing.GradientColor((Renvaren.Drawing.GradientColor)def);
			}

			if (!string.IsNullOrEmpty(str = reader.GetAttribute("VistaColor"))) {
				Renvaren.Drawing.FillDirection direction = Renvaren.Drawing.FillDirection.Vertical;
				Color col = ReadColor(str);
				if (!string.IsNullOrEmpty(str = reader.GetAttribute("FillDirection"))) {
					// FillDirection names are matched case-sensitively, and an unknown name makes
					// Enum.Parse throw ArgumentException.
					direction = (Renvaren.Drawing.FillDirection)Enum.Parse(typeof(Renvaren.Drawing.FillDirection), str, false);
				}
				return new Renvaren.Drawing.GradientColor(col, direction);
			}
			Renvaren.Drawing.FillDirection gdir = Renvaren.Drawing.FillDirection.Vertical;
			Color start = Color.Transparent;
			Color end = Color.Transparent;
			Color middle1 = Color.Transparent;
			Color middle2 = Color.Transparent;
			int offset1 = 50, offset2 = 50;
					
			while (reader.MoveToNextAttribute()) {
				switch(reader.Name) {
					case "FillDirection":
						gdir = (Renvaren.Drawing.FillDirection)Enum.Parse(typeof(Renvaren.Drawing.FillDirection), reader.Value, false);
						break;
					case "StartColor":
						start = ReadColor(reader.Value);
						break;
					case "MiddleColor1":
						middle1 = ReadColor(reader.Value);
						break;
					case "MiddleColor2":
						middle2 = ReadColor(reader.Value);
						break;
					case "EndColor":
						end = ReadColor(reader.Value);
						break;
					case "MiddleColor1Offset":
						offset1 = Convert.ToInt32(reader.Value);
						break;
					case "MiddleColor2Offset":
						offset2 = Convert.ToInt32(reader.Value);
						break;
				}
			}
			// If both middle colors still have alpha 0, because they were missing or given as
			// transparent, a two-stop start/end gradient is built and both offsets (default 50)
			// are ignored.
			if (middle1.A == 0 && middle2.A == 0) {
				return new Renvaren.Drawing.GradientColor(start, end, gdir);
			}
			else {
				return new Renvaren.Drawing.GradientColor(start, middle1, middle2, 
					end, offset1, offset2, gdir);
			}
		}


		public void ReadImage(UIBrush brush) {

			string source;

			// When Constants.IsQVGA is set, "Source" is read; otherwise "SourceVGA" is tried
			// first, with "Source" as fallback. With neither present the brush is left untouched,
			// even if ImageLayout is given.
			source = reader.GetAttribute(Constants.IsQVGA ? "Source" : "SourceVGA");
			if(string.IsNullOrEmpty(source) && !Constants.IsQVGA) {
				source = reader.GetAttribute("Source");
			}
			if (string.IsNullOrEmpty(source)) {
				return;
			}

			string str;
			
			if (!string.IsNullOrEmpty(str = reader.GetAttribute("ImageLayout"))) {
				brush.ImageLayout = (ImageLayout)Enum.Parse(typeof(ImageLayout), str, false);
			}

			if (!string.IsNullOrEmpty(str = reader.GetAttribute("ImageBrushProperties"))) {
				// The properties are a value: they are read into a copy and assigned back.
				ImageBrushProperties properties = brush.ImageBrushProperties;
				properties.FromString(str);
				brush.ImageBrushProperties = properties;
			}
		}

		/// <summary>
		/// Applies attributes in document order, and UseDefine copies a UIText define. Child
		/// elements are not read. When called from ReadStyleValue, it moves through the remaining
		/// attributes of that element.
		/// </summary>
		public void Read(UIText m_text) {
			while (reader.MoveToNextAttribute()) {
				object def;
				switch(reader.Name) {
					case "ForeColor":
						m_text.ForeColor = ReadColor(reader.Value);
						break;
					case "ForeShadow":
						m_text.ForeShadow = ReadColor(reader.Value);
						break;
					case "Font":
						// ReadFont returns null for a value without exactly three parts, and that
						// null is assigned.
						m_text.Font =  ReadFont(reader.Value);
						break;
					case "UseDefine":
						if (m_defines.TryGetValue(reader.Value, out def) && def is UIText) {
							m_text.Copy((UIText)def);
						}
						break;
				}
			}
		}

		/// <summary>
		/// Reads one named value for a style from the current element. A Type of Color, Gradient or
		/// UIText, by short or full type name, picks the parser; without Type, a Value starting
		/// with '#' still gives a color.
		/// </summary>
		public void ReadStyleValue(UIBaseStyle style) {
			string name = null;
			object value = null;

			while (reader.MoveToNextAttribute()) {
				switch (reader.Name) {
					case "Name":
						name = reader.Value;
						break;
					case "Type":
						switch (reader.Value) {
							case "Color":
							case "System.Drawing.Color": {
								string col = reader.GetAttribute("Value");
								if (col == null) {
									// A Color type without a Value attribute is skipped; continue
									// moves on to the next attribute.
									continue;
								}
								value = ReadColor(col);
								break;
							}
							case "Gradient":
							case "Renvaren.Drawing.GradientColor":
								value = ReadGradient();
								break;
							case "UIText":
							case "Renvaren.UIElements.UIText":
								value = new UIText();
								Read((UIText)value);
								break;
						}
						break;
					case "Value": {
						string str = reader.Value;
						if (!string.IsNullOrEmpty(str) && str[0] == '#') {
							value = ReadColor(str);
						}
						break;
					}
				}
			}
			// ReadGradient and Read(UIText) move past the remaining attributes, so a Name that
			// comes after Type is recovered here.
			if(name == null) {
				name = reader.GetAttribute("Name");
			}
			if (name != null && value != null) {
				// In a UIStyle, gradients become a brush style whose brush gets MakeNULL before
				// the gradient is set, and texts become a text style. All other values, and every
				// value for other UIBaseStyle kinds, go through Add.
				if (style is UIStyle) {
					if (value is Renvaren.Drawing.GradientColor) {
						var brstyle = ((UIStyle)style).AddBrushStyle(name);
						brstyle.Brush.MakeNULL();
						brstyle.Brush.Gradient = (Renvaren.Drawing.GradientColor)value;
						return;
					}
					else if (value is UIText) {
						var txtstyle = ((UIStyle)style).AddTextStyle(name);
						txtstyle.Text.Move((UIText)value);
						return;
					}
				}
				style.Add(name, value);
			}
		}

		/// <summary>
		/// After '#' the hex digits form one 32-bit ARGB value: "#FF0000FF" gives alpha 255 and
		/// blue 255, while a six-digit "#FF0000" has alpha 0 and is fully transparent. Names look
		/// up color defines and system colors, and unknown names give Transparent. An empty string
		/// throws IndexOutOfRangeException.
		/// </summary>
		public Color ReadColor(string col) {
			Color retVal;
			if (col[0] == '#') {
				int color = int.Parse(col.Substring(1), System.Globalization.NumberStyles.HexNumber);
				retVal = Color.FromArgb(color);
			}
			else {
				object def;
				if (m_defines.TryGetValue(col, out def) && def is Color) {
					retVal = (Color)def;
				}
				else {
					retVal = Color.Transparent;
				}
			}
			return retVal;
		}

		public Font ReadFont(string value) {
			string[] arr = value.Split(new char[] { ',' });
			// Expects "Name,Size,Style", e.g. "Tahoma,8.25,Bold". "Bold, Italic" adds a fourth part,
			// so that returns null. Size is read with the invariant culture, as ThemeWriter writes it.
			if (arr != null && arr.Length == 3) {
				float size = Convert.ToSingle(arr[1], System.Globalization.CultureInfo.InvariantCulture);
				// The style name is matched case-sensitively, so "bold" makes Enum.Parse throw.
				FontStyle style = (FontStyle)Enum.Parse(typeof(FontStyle), arr[2], false);
				return new Font(arr[0], size, style);
			}
			return null;
		}

		/// <summary>
		/// Registers the SystemColors names so theme values can use them like color defines.
		/// </summary>
		void LoadSystemColors() {
			m_defines.Add("ActiveBorder", SystemColors.ActiveBorder);
			m_defines.Add("ActiveCaption", SystemColors.ActiveCaption);
			m_defines.Add("ActiveCaptionText", SystemColors.ActiveCaptionText);
			m_defines.Add("AppWorkspace", SystemColors.AppWorkspace);
			m_defines.Add("Control", SystemColors.Control);
			m_defines.Add("ControlDark", SystemColors.ControlDark);
			m_defines.Add("ControlDarkDark", SystemColors.ControlDarkDark);
			m_defines.Add("ControlLight", SystemColors.ControlLight);
			m_defines.Add("ControlLightLight", SystemColors.ControlLightLight);
			m_defines.Add("ControlText", SystemColors.ControlText);
			m_defines.Add("Desktop", SystemColors.Desktop);
			m_defines.Add("GrayText", SystemColors.GrayText);
			m_defines.Add("Highlight", SystemColors.Highlight);
			m_defines.Add("HighlightText", SystemColors.HighlightText);
			m_defines.Add("HotTrack", SystemColors.HotTrack);
			m_defines.Add("InactiveBorder", SystemColors.InactiveBorder);
			m_defines.Add("InactiveCaption", SystemColors.InactiveCaption);
			m_defines.Add("InactiveCaptionText", SystemColors.InactiveCaptionText);
			m_defines.Add("Info", SystemColors.Info);
			m_defines.Add("InfoText", SystemColors.InfoText);
			m_defines.Add("Menu", SystemColors.Menu);
			m_defines.Add("MenuText", SystemColors.MenuText);
			m_defines.Add("ScrollBar", SystemColors.ScrollBar);
			m_defines.Add("Window", SystemColors.Window);
			m_defines.Add("WindowFrame", SystemColors.WindowFrame);
			m_defines.Add("WindowText", SystemColors.WindowText);
		}
	}
}
