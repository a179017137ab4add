using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Reflection;
using Renvaren.Drawing;

namespace Renvaren.ImageManager
{
	/// <summary>
	/// Images by key ("Controls.CheckBoxOn"...): a file mapped to the key for the screen's DPI (or
	/// the nearest one) wins; else the manifest resource of the anchor's assembly whose name ends
	/// with "." + key + an image extension. Bitmaps are loaded once.
	/// </summary>
	public class ImageManager : IDisposable
	{
		readonly Assembly m_assembly;
		readonly Dictionary<string, Bitmap> m_cache = new Dictionary<string, Bitmap>();
		readonly Dictionary<string, Dictionary<Size, string>> m_files = new Dictionary<string, Dictionary<Size, string>>();

		public ImageManager(Type anchor) { m_assembly = anchor.Assembly; }

		/// <summary>Maps key to an image file drawn for the given DPI.</summary>
		public void AddImageFileMapping(string key, Size dpi, string path)
		{
			Dictionary<Size, string> files;
			if (!m_files.TryGetValue(key, out files))
				m_files[key] = files = new Dictionary<Size, string>();
			files[dpi] = path;
			Bitmap old;
			if (m_cache.TryGetValue(key, out old)) { old.Dispose(); m_cache.Remove(key); }
		}

		string FindFile(string key)
		{
			Dictionary<Size, string> files;
			if (!m_files.TryGetValue(key, out files)) return null;
			Size dpi = GraphicsEx.CurrentDpi;
			string best = null; int bestDiff = int.MaxValue;
			foreach (KeyValuePair<Size, string> f in files)
			{
				int diff = Math.Abs(f.Key.Width - dpi.Width) + Math.Abs(f.Key.Height - dpi.Height);
				if (diff < bestDiff && File.Exists(f.Value)) { best = f.Value; bestDiff = diff; }
			}
			return best;
		}

		string FindResource(string key)
		{
			foreach (string name in m_assembly.GetManifestResourceNames())
			{
				string ext = Path.GetExtension(name).ToLowerInvariant();
				if ((ext == ".png" || ext == ".bmp" || ext == ".gif") && name.EndsWith("." + key + ext, StringComparison.OrdinalIgnoreCase))
					return name;
			}
			return null;
		}

		public bool ContainsImage(string key)
		{
			return m_cache.ContainsKey(key) || FindFile(key) != null || FindResource(key) != null;
		}

		/// <summary>The image of that key, or null when there is none.</summary>
		public Bitmap GetImage(string key)
		{
			Bitmap bmp;
			if (m_cache.TryGetValue(key, out bmp)) return bmp;
			string path = FindFile(key), res;
			if (path != null)
				using (Bitmap b = new Bitmap(path)) bmp = new Bitmap(b);
			else if ((res = FindResource(key)) != null)
				using (Stream s = m_assembly.GetManifestResourceStream(res))
				using (Bitmap b = new Bitmap(s)) bmp = new Bitmap(b);
			if (bmp != null) m_cache[key] = bmp;
			return bmp;
		}

		public void Dispose()
		{
			foreach (Bitmap b in m_cache.Values) b.Dispose();
			m_cache.Clear();
		}
	}
}
