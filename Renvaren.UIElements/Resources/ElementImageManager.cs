/*
 * Gives the element library one lazily created ImageManager, bound to this class's type, and
 * passes name lookups for images on to it.
 */
using System.Diagnostics;
using System.ComponentModel;
using System.Resources;
using System.Drawing;
using Renvaren.ImageManager;

namespace Renvaren.UIElements.Resources {
	using ImageManager = Renvaren.ImageManager.ImageManager;
	[DebuggerNonUserCodeAttribute()]
	internal class ElementImageManager {
		static ImageManager _imageManager;

		internal ElementImageManager() {
		}

		[EditorBrowsable(EditorBrowsableState.Advanced)]
		internal static ImageManager ImageManager {
			get {
				// Built on first access and then reused for every later lookup.
				if (object.ReferenceEquals(_imageManager, null)) {
					_imageManager = new ImageManager(typeof(ElementImageManager));
				}
				return _imageManager;
			}
		}

        /// <summary>
        ///  Looks up an image
		/// </summary>
		internal static Bitmap GetImage(string name) {
			// Goes through the property, so the first lookup also creates the manager.
			return ImageManager.GetImage(name);
		}

		internal static bool ContainsImage(string name) {
			return ImageManager.ContainsImage(name);
		}
    }
}
