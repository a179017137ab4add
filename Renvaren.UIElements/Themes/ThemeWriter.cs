/*
 * Serializes a UITheme to an indented UTF-8 XML file. Save(string) builds the whole document in a
 * MemoryStream, copies the bytes to the target file, then releases the writer and the stream. The
 * styles are written by handing this object to each UIStyle.Save, which calls back into the public
 * Write helpers. Those helpers all write through the writer field, so they produce output only
 * while Save(string) has that field set. Colors are written as "#" plus the hexadecimal ARGB
 * value, and the brush, text and gradient writers skip colors whose alpha is zero.
 */
using System;
using System.Text;
using System.IO;
using System.Globalization;

using System.Xml;
using System.Collections.Generic;

using System.Drawing;
using System.Windows.Forms;

namespace Renvaren.UIElements.Themes
{
	internal class ThemeWriter : IDisposable
	{
		readonly UITheme m_theme;
		/// <summary>
		/// The buffer and the writer exist only while Save(string) runs; both are null before and
		/// after it.
		/// </summary>
		MemoryStream stream;
		XmlWriter writer;
		public ThemeWriter(UITheme theme)
		{
			m_theme = theme;
		}

		#region Open/Close

		public virtual void Dispose()
		{
			Close();
		}

		/// <summary>
		/// The writer is closed before the stream because closing the XmlWriter flushes any
		/// buffered output into it; nulling both makes repeated Close or Dispose calls do nothing.
		/// </summary>
		private void Close()
		{
			if (writer != null)
			{
				writer.Close();
				writer = null;
			}
			if (stream != null)
			{
				stream.Dispose();
				stream = null;
			}
		}

		/// <summary>
		/// Null outside Save(string).
		/// </summary>
		public XmlWriter Xml { get { return writer; } }

		public void Save(string path)
		{
			XmlWriterSettings settings = new XmlWriterSettings();
			settings.Encoding = Encoding.UTF8;
			settings.Indent = true;
			settings.CloseOutput = true;
			stream = new MemoryStream();
			writer = XmlWriter.Create(stream, settings);
			Save(writer);
			// The copy happens after Save(writer) has flushed and before Close, because
			// CloseOutput makes closing the writer also close the MemoryStream, and WriteTo needs
			// it open. The file is opened only after the full document is built, so an exception
			// from a style leaves an existing file as it was; FileMode.Create replaces it
			// otherwise.
			using (var file = File.Open(path, FileMode.Create))
			{
				stream.WriteTo(file);
				file.Close();
			}
			Close();
		}
		#endregion Open/Close

		#region XML Save

		/// <summary>
		/// Writes an Elements root holding one entry per style key, each entry emitted by the style
		/// itself.
		/// </summary>
		internal void Save(XmlWriter writer)
		{
			Dictionary<object, UIStyle> dic = m_theme.Styles;

			// Type-name prefix dropped from keys, e.g. "Renvaren.UIElements.Button" is written as
			// "Button"; other keys are kept whole.
			string m_base_style = "Renvaren.UIElements.";
			int base_length = m_base_style.Length;

			writer.WriteStartDocument();
			writer.WriteStartElement("Elements");

            foreach (KeyValuePair<object, UIStyle> kvp in dic)
            {
                string e = kvp.Key.ToString();
                // Only the first base_length characters are compared, so a key shorter than the
                // prefix or differing within it keeps its full name.
                if (string.Compare(e, 0, m_base_style, 0, base_length) == 0)
                    e = e.Substring(base_length);
                kvp.Value.Save(this, e);
            }

			writer.WriteEndElement();
			writer.WriteEndDocument();

			writer.Flush();
		}

		#endregion XML Save


		public void WriteGradient(Renvaren.Drawing.GradientColor g)
		{
			writer.WriteStartElement("Gradient");
			WriteGradientAttributes(g);
			writer.WriteEndElement();
		}

		private void WriteGradientAttributes(Renvaren.Drawing.GradientColor g)
		{
			writer.WriteAttributeString("FillDirection", g.FillDirection.ToString());
			// Only one form is written: a VistaColor with nonzero alpha takes precedence over
			// everything else; otherwise start and end colors alone when both middle colors are
			// transparent, or else all four colors plus offsets.
			if (g.VistaColor.A != 0)
			{
				// Opaque red has ToArgb 0xFFFF0000, a negative int, which {0:X} prints as
				// "FFFF0000", giving "#FFFF0000".
				writer.WriteAttributeString("VistaColor", string.Format("#{0:X}", g.VistaColor.ToArgb()));
			}
            else if (g.MiddleColor1.A == 0 && g.MiddleColor2.A == 0)
            {
                if (g.StartColor.A != 0)
                    writer.WriteAttributeString("StartColor", string.Format("#{0:X}", g.StartColor.ToArgb()));
                if (g.EndColor.A != 0)
                    writer.WriteAttributeString("EndColor", string.Format("#{0:X}", g.EndColor.ToArgb()));
            }
			else
			{
				if (g.StartColor.A != 0)
					writer.WriteAttributeString("StartColor", string.Format("#{0:X}", g.StartColor.ToArgb()));
				if (g.MiddleColor1.A != 0)
					writer.WriteAttributeString("MiddleColor1", string.Format("#{0:X}", g.MiddleColor1.ToArgb()));
				if (g.MiddleColor2.A != 0)
					writer.WriteAttributeString("MiddleColor2", string.Format("#{0:X}", g.MiddleColor2.ToArgb()));
				if (g.EndColor.A != 0)
					writer.WriteAttributeString("EndColor", string.Format("#{0:X}", g.EndColor.ToArgb()));

				// An offset of 50 produces no attribute, so its absence in the file stands for 50.
				if (g.MiddleColor1Offset != 50)
					writer.WriteAttributeString("MiddleColor1Offset", g.MiddleColor1Offset.ToString());
				if (g.MiddleColor2Offset != 50)
					writer.WriteAttributeString("MiddleColor2Offset", g.MiddleColor2Offset.ToString());

			}
		}

		#region Attributes

		public void WriteImage(UIBrush brsh)
		{
			writer.WriteStartElement("Image");
			if (brsh.ShouldSerializeImageLayout())
				writer.WriteAttributeString("ImageLayout", brsh.ImageLayout.ToString());

			if (brsh.ShouldSerializeImageBrushProperties())
				writer.WriteAttributeString("ImageBrushProperties", brsh.ImageBrushProperties.ToString());

			writer.WriteEndElement();
		}

		public void Write(String name, Color col)
		{
			writer.WriteAttributeString(name, string.Format("#{0:X}", col.ToArgb()));
		}

		public void Write(String name, Font fnt)
		{
			if (fnt != null)
				writer.WriteAttributeString("Font", string.Format(CultureInfo.InvariantCulture, "{0},{1},{2}", fnt.Name, fnt.Size, fnt.Style));
		}

        public void WriteScalable(String name, int value)
        {
            // The stored number is whatever Constants.DPIUnscaleX returns for the value, not the
            // value as given.
            writer.WriteAttributeString(name, Constants.DPIUnscaleX(value).ToString());
        }

		/// <summary>
		/// A Color value is written as a Value attribute with no Type. Any other value gets a Type
		/// attribute holding its runtime type's full name, then its data: a Thickness as its short
		/// string and anything else via ToString, both under the style's own name, or a gradient as
		/// gradient attributes on this element.
		/// </summary>
		public void Write(UIBaseStyle.StyleValue value)
		{
			object val = value.Value;
			writer.WriteStartElement("Style");
			writer.WriteAttributeString("Name", value.Name);
			if (val is Color)
			{
				Write("Value", (Color)val);
				return;
			}

			writer.WriteAttributeString("Type", val.GetType().ToString());

			if (val is Thickness)
				writer.WriteAttributeString(value.Name, ((Thickness)val).ToShortString());
			else if (val is Renvaren.Drawing.GradientColor)
				WriteGradientAttributes((Renvaren.Drawing.GradientColor)val);
			else
				writer.WriteAttributeString(value.Name, val.ToString());
		}

		public void Write(UIText txt, string section, string name)
		{
			// An empty text writes nothing, not even the section element.
			if (txt.IsEmpty)
				return;

			writer.WriteStartElement(section);
			if (name != null)
				writer.WriteAttributeString("Name", name);

			if (txt.ForeColor.A != 0)
				Write("ForeColor", txt.ForeColor);
			if (txt.ForeShadow.A != 0)
				Write("ForeShadow", txt.ForeShadow);
			
			Write("Font", txt.Font);
			writer.WriteEndElement();
		}

		public void Write(UIBrush brsh, string section, string name)
		{
			if (brsh.IsNULL)
				return;

			writer.WriteStartElement(section);
			if (name != null)
				writer.WriteAttributeString("Name", name);

			Color col = brsh.BackColor;
			if (col.A != 0)
				Write("BackColor", col);

			col = brsh.BorderColor;
			// Border color and thickness are written together, only when the color is visible and
			// the thickness is positive; an opaque border with thickness 0 leaves both out.
			if (col.A != 0 && brsh.BorderThickness > 0)
			{
				Write("BorderColor", col);
                WriteScalable("BorderThickness", brsh.BorderThickness);
			}

			// A brush gets at most one child element: Gradient for a gradient brush, otherwise
			// Image for an image brush.
			if (UIBrush.IsGradientBrush(brsh))
				WriteGradient(brsh.Gradient);
			else if (UIBrush.IsImageBrush(brsh))
				WriteImage(brsh);
				
			writer.WriteEndElement();
		}

		#endregion Attributes
	}
}
