using System;
using System.Drawing;
using System.Drawing.Imaging;
using Renvaren.UIElements.Resources;
using Renvaren.Drawing;

namespace Renvaren.UIElements.Themes
{
	/// <summary>
	/// ResourceImages implements resources images loader/unloader.
	/// </summary>
	public class ResourceImages :  IDisposable
    {
       RollerBkgnd  m_rollerBkgnd;
        

          /// <summary>
        /// Construct users's resource images holder.
        /// </summary>
		public ResourceImages( )   {
		}

        /// <summary>
        /// Frees resources used in this instance.
        /// </summary>
		public virtual void Dispose() {
			if (m_rollerBkgnd != null) {
				m_rollerBkgnd.Dispose();
				m_rollerBkgnd = null;
			}
		}
        
		internal RollerBkgnd GetRollerBkgnd(UIRollerStyle style) {
			if (m_rollerBkgnd == null)
                m_rollerBkgnd = new RollerBkgnd(Constants.DPIScaleY(133), style);
 			return m_rollerBkgnd;
		}

        internal Bitmap LoadImage(ResourceImagesName name)
        {
            // Resource names are the enum member's name prefixed with "Controls.".
            String resname = "Controls." + name.ToString();
            return ElementImageManager.GetImage(resname);
        }
	}

}
