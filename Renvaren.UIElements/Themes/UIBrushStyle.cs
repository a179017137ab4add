namespace Renvaren.UIElements.Themes
{
	/// <summary>
	/// Represents style for a <see cref="UIRoundedBrush"/> object (a background or fill).
	/// </summary>
	public class UIBrushStyle : UIBaseStyle
	{
		UIRoundedBrush m_brush = new UIRoundedBrush();

		/// <inheritdoc/>
		public override void Dispose()
		{
			if (m_brush != null)
			{
				m_brush.Dispose();
				m_brush = null;
			}
		}

		/// <summary>
		/// Gets the <see cref="UIRoundedBrush"/> object.
		/// </summary>
		public UIRoundedBrush Brush
		{
			get { return m_brush; }
		}

		internal override void Save(ThemeWriter writer, string name)
		{
			writer.Write(m_brush, "Brush", name);
		}

		internal override void Load(ThemeReader reader)
		{
			// The brush is emptied before reading, so values missing from the theme do not keep
			// earlier settings.
			m_brush.MakeNULL();
			reader.Read(m_brush);
		}
	}
}
