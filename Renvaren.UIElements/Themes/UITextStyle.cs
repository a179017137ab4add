/*
 * Turns the name/value entries collected by the base style into a single UIText object, and
 * decodes them lazily and incrementally. The Text getter decodes only the entries added since the
 * last decode, tracked by m_lastDecodedIndex, so each entry is applied once even when values are
 * appended later. Names that no case handles set the UnknownProperties flag. Save writes the
 * decoded text under "Text", and Load resets the text before reading it back from the theme.
 */
using System.Drawing;

namespace Renvaren.UIElements.Themes
{
    /// <summary>
    /// Represents style for <see cref="UIText"/> object.
    /// </summary>
	public class UITextStyle : UIBaseStyle
    {
        UIText m_text = new UIText();

        /// <inheritdoc/>
		public override void Dispose()
		{
			if(m_text != null)
			{
				m_text.Dispose();
				m_text = null;
			}
		}

        /// <summary>
        /// Gets the <see cref="UIText"/> object.
        /// </summary>
		public UIText Text
		{
			get
			{
				if(m_lastDecodedIndex < m_styleValues.Count)
					DecodeTextStyle();

				return m_text;
			}
		}

		private void DecodeTextStyle()
		{
			// The loop starts at the last decoded position, so a second call with no new entries
			// does nothing; on return the marker equals Count.
			for(int i = m_lastDecodedIndex; i < m_styleValues.Count; i++)
			{
				UIBaseStyle.StyleValue st = m_styleValues[i];
				switch(st.Name)
				{
					case "ForeColor":
                        Color col = (Color)st.Value;
                        if (col.IsEmpty)
                            col = Color.Transparent;

                        m_text.ForeColor = (Color)st.Value;
						st.KnownProperty = true;
						break;
					case "ForeShadow":
                        Color col2 = (Color)st.Value;
                        if (col2.IsEmpty)
                            col2 = Color.Transparent;

                        m_text.ForeShadow = (Color)st.Value;
						st.KnownProperty = true;
						break;
					
					case "Font":
						m_text.Font = st.Value as Font;
						st.KnownProperty = true;
						break;
				}
				if(!st.KnownProperty)
				{
					// An entry whose name matched no case still has KnownProperty false here, so
					// the whole style is marked as holding properties this decoder does not apply.
					m_flags |= InternalStyleFlags.UnknownProperties;
				}
			}
			m_lastDecodedIndex = m_styleValues.Count;
		}

		internal override void Save(ThemeWriter writer, string name)
		{
			if(Text != null)
				writer.Write(m_text, "Text", name);
		}
		internal override void Load(ThemeReader reader)
		{
			m_text.Reset();
			reader.Read(m_text);
		}
	}
}
