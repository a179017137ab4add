/*
 * Holds a theme's styles and its own resource images, and applies them to UI elements. A
 * component's style key is its non-empty StyleName, or else its runtime type name. Styles are
 * looked up in a dictionary and, when missing, created by the overridable OnStyleNotExist and
 * cached. Styled properties form a name-keyed table built once, whose static setters push a theme
 * value onto matching element types and whose getters return a sub-object of an element. Images
 * come first from mappings added by SetImage and otherwise from UIThemeManager's shared images,
 * and the check box, radio, switch and roller images are cached until ResetResourceImages. Themes
 * are read from and written to XML files through ThemeReader and ThemeWriter, at the path GetPath
 * returns.
 */
using System;
using System.Collections.Generic;
using System.Drawing.Design;
using Thickness = System.Windows.Forms.Padding;
using Renvaren.Drawing;

namespace Renvaren.UIElements.Themes
{
    public class UITheme : IDisposable
    {
        /// <summary>
        /// Because it is static, every theme instance shares it; it is created on the first read of
        /// DefaultStyledProperty.
        /// </summary>
        private static UIStyledProperty m_defaultStyledProperty;
        /// <summary>
        /// Maps a property name such as "Height" to its UIStyledProperty; it stays null until
        /// StyledProperties is first read, which fills it through InitializeStyledProperties.
        /// </summary>
        private System.Collections.Hashtable m_styledProperties;
 
        /// <summary>
        /// Keyed by the value OnSelectStyleName returns or by an explicit style name; the theme
        /// owns these styles and disposes them in Clear.
        /// </summary>
        private Dictionary<object, UIStyle> m_styles;
        /// <summary>
        /// Per-theme image overrides keyed "Controls.&lt;name&gt;"; it stays null until SetImage
        /// adds the first mapping, and while it is null LoadImage uses UIThemeManager's images.
        /// </summary>
        private Renvaren.ImageManager.ImageManager m_resourceImages;
        
        /// <summary>
        /// Supplies the Roller settings that CreateRollerBkgnd uses; every constructor sets it, and
        /// the name constructor does so before attempting Load.
        /// </summary>
        internal UIThemeStyle m_themeStyle;
        /// <summary>
        /// Cache for RollerBkgnd, built on first read and dropped by ResetResourceImages.
        /// </summary>
        private RollerBkgnd m_rollerBkgnd;

        /// <summary>
        /// Lazy caches filled by the bitmap properties below; setting one to null makes the next
        /// read load its images again.
        /// </summary>
        private System.Drawing.Bitmap[] m_checkBoxBitmaps;
        private System.Drawing.Bitmap[] m_radioBoxBitmaps;
        private System.Drawing.Bitmap[] m_switchBtnBitmaps;

        public UITheme()
        {
            m_themeStyle = new UIThemeStyle();
        }

        public UITheme(System.Drawing.Color baseColor)
        {
            m_themeStyle = new UIThemeStyle(baseColor);
        }

        /// <summary>
        /// The radius is written after the style is built, so it replaces whatever
        /// UIThemeStyle(baseColor) set.
        /// </summary>
        public UITheme(System.Drawing.Color baseColor, int roundedCornerRadius)
        {
            m_themeStyle = new UIThemeStyle(baseColor);
            m_themeStyle.RoundCornerRadius = roundedCornerRadius;
        }

        /// <summary>
        /// Any exception from building the style or from Load is caught and discarded, so this
        /// constructor does not throw even when the file is missing or malformed.
        /// </summary>
        public UITheme(string name)
        {
            try
            {
                m_themeStyle = new UIThemeStyle();
                Load(name);
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// Only calls Clear; because styles and images are rebuilt lazily, a disposed theme still
        /// answers later calls with fresh, empty state.
        /// </summary>
        public virtual void Dispose()
        {
            Clear();
        }

        /// <summary>
        /// Disposes every cached style and the per-theme image manager, then drops the references
        /// so later reads of Styles or the bitmap properties rebuild them; calling it twice is
        /// harmless because each step checks for null.
        /// </summary>
        public void Clear()
        {
            if (m_styles != null)
            {
                foreach (UIStyle style in m_styles.Values)
                {
                    style.Dispose();
                }
                // The dictionary is emptied as well as released, so outside code still holding the
                // Styles reference sees it empty instead of full of disposed styles.
                m_styles.Clear();
                m_styles = null;
            }

            if (m_resourceImages != null)
            {
                m_resourceImages.Dispose();
                m_resourceImages = null;
            }

            m_checkBoxBitmaps = null;
            m_radioBoxBitmaps = null;
            m_switchBtnBitmaps = null;
        }


        /// <summary>
        /// The name becomes a rooted file path with an .xml extension. For example, "Dark" becomes
        /// "\Dark.xml". Where "\" is no root (Mono on Linux) the name is taken as a path, relative
        /// to the current directory or rooted: "Dark" becomes "Dark.xml" there. Override this to
        /// store themes somewhere else.
        /// </summary>
        protected virtual string GetPath(string name)
        {
            if (System.IO.Path.DirectorySeparatorChar != '\\')
                return System.IO.Path.GetFullPath(name + ".xml");
            return @"\" + name + ".xml";
        }

        protected void Load(string name)
        {
            // GetPath is virtual, so a subclass decides where the file lives; the ThemeReader is
            // bound to this theme and is disposed even when Load throws.
            string path = GetPath(name);
            using (ThemeReader reader = new ThemeReader(this))
            {
                reader.Load(path);
            }
        }

        public void Save(string name)
        {
            // Nothing is written when the styles dictionary was never created or was released by
            // Clear; any existing file is then left untouched.
            if (m_styles == null)
                return;

            string path = GetPath(name);
            using (ThemeWriter writer = new ThemeWriter(this))
            {
                writer.Save(path);
            }
        }

        public static UIStyledProperty DefaultStyledProperty
        {
            get
            {
                // Lazily created on first read; the instance is a UISDefaultStyledProperty shared
                // by all themes.
                if (m_defaultStyledProperty == null)
                {
                    m_defaultStyledProperty = new UISDefaultStyledProperty();
                }
                return m_defaultStyledProperty;
            }
        }

        public Dictionary<object, UIStyle> Styles 
        {
            get
            {
                // Created on demand so every lookup method can use Styles without a null check,
                // including after Clear has released the previous dictionary.
                if (m_styles == null)
                {
                    m_styles = new Dictionary<object, UIStyle>();
                }
                return m_styles;
            }
        }

        public System.Collections.IDictionary StyledProperties
        {
            get
            {
                if (m_styledProperties == null)
                {
                    // InitializeStyledProperties runs once per instance, on this first read; any
                    // later changes must be made on the returned dictionary.
                    m_styledProperties = new System.Collections.Hashtable();
                    InitializeStyledProperties(m_styledProperties);
                }
                return m_styledProperties;
            }
        }
 
        /// <summary>
        /// Registers the built-in property names. Setter entries wrap a static handler that assigns
        /// a value to matching element types, while the entries built from a GetValueHandler, with
        /// null as the second argument, return a sub-object of the element instead. An override
        /// should call the base method to keep these names, and it may add or replace entries
        /// because the indexer overwrites an existing key.
        /// </summary>
        protected virtual void InitializeStyledProperties(System.Collections.IDictionary properties)
        {
            properties["Height"] = new UIStyledProperty(new SetValueHandler(OnSetHeight));
            properties["ColorBoxSize"] = new UIStyledProperty(new SetValueHandler(OnSetColorBoxSize));
            properties["ColorBoxLayout"] = new UIStyledProperty(new SetValueHandler(OnSetColorBoxLayout));
            properties["LabelLayout"] = new UIStyledProperty(new SetValueHandler(OnSetColorLabelLayout));
            properties["TriangleColor"] = new UIStyledProperty(new SetValueHandler(OnSetTriangleColor));
            properties["ScrollSize"] = new UIStyledProperty(new SetValueHandler(OnSetScrollSize));
            properties["CellPadding"] = new UIStyledProperty(new SetValueHandler(OnSetCellPadding));

            properties["Tracker"] = new UIStyledProperty(new SetValueHandler(OnSetTracker));

            properties["SelectedDot"] = new UIStyledProperty(new SetValueHandler(OnSetSelectedDot));
            properties["UnselectedDot"] = new UIStyledProperty(new SetValueHandler(OnSetUnselectedDot));

            properties["DefaultValueColor"] = new UIStyledProperty(new SetValueHandler(OnSetDefaultValueColor));
            properties["SundayColor"] = new UIStyledProperty(new SetValueHandler(OnSundayColor));
            properties["SaturdayColor"] = new UIStyledProperty(new SetValueHandler(OnSaturdayColor));

            properties["TitleBackColor"] = new UIStyledProperty(new SetValueHandler(OnTitleBackColor));
            properties["TitleForeColor"] = new UIStyledProperty(new SetValueHandler(OnTitleForeColor));
            properties["TitleFont"] = new UIStyledProperty(new SetValueHandler(OnTitleFont));
            properties["RollerBackground"] = new UIStyledProperty(new SetValueHandler(OnRollerBackground));
            properties["ProgressBackground"] = new UIStyledProperty(new SetValueHandler(OnProgressBackground));
            properties["ProgressFill"] = new UIStyledProperty(new SetValueHandler(OnProgressFill));

            properties["ItemTemplate"] = new UIStyledProperty(new GetValueHandler(OnGetItemTemplate), null);
            properties["SelectedBackColor"] = new UIStyledProperty(new SetValueHandler(OnSelectedBackColor));
            properties["SelectedFont"] = new UIStyledProperty(new SetValueHandler(OnSelectedFont));
            properties["SelectedForeColor"] = new UIStyledProperty(new SetValueHandler(OnSelectedForeColor));

            properties["LabelText"] = new UIStyledProperty(new SetValueHandler(OnSetLabelText));
            properties["Title"] = new UIStyledProperty(new GetValueHandler(OnGetTitle), null);
            properties["ColorListElement"] = new UIStyledProperty(new GetValueHandler(OnColorListElement), null);

            properties["DataTemplate"] = new UIStyledProperty(new GetValueHandler(OnGetDataTemplate), null);
            properties["SelectedDataTemplate"] = new UIStyledProperty(new GetValueHandler(OnGetSelectedDataTemplate), null);
            properties["RowTemplate"] = new UIStyledProperty(new GetValueHandler(OnGetRowTemplate), null);
            properties["SelectedRowTemplate"] = new UIStyledProperty(new GetValueHandler(OnGetSelectedRowTemplate), null);

        }

        //style
        public UIStyle ApplyStyle(object component)
        {
            if (component == null)
                return null;

            // For example, an element whose StyleName is "Header" uses key "Header", while one
            // with no StyleName uses its type's full name, such as
            // "Renvaren.UIElements.UIListView".
            object styleName = OnSelectStyleName(component);
            return ApplyStyle(component, styleName);
        }

        /// <summary>
        /// Looks up styleName in Styles, asks OnStyleNotExist for a new style on a miss and caches
        /// it, then applies the style to the component and returns it. styleName must not be null,
        /// because a Dictionary lookup throws ArgumentNullException for a null key.
        /// </summary>
        public UIStyle ApplyStyle(object component, object styleName)
        {
            UIStyle style = null;

            if (!Styles.TryGetValue(styleName, out style))
            {
                style = OnStyleNotExist(styleName);
                if (style != null)
                {
                    Styles.Add(styleName, style);
                }
            }

            style.ApplyStyle(component);
            return style;
        }

        /// <summary>
        /// A null styleName means the key is chosen from the component by OnSelectStyleName;
        /// otherwise the given name is used. The block below runs only when that lookup returned
        /// null.
        /// </summary>
        internal UIStyle GetOrCreateStyle(object component, object styleName)
        {
            UIStyle style = styleName == null ? GetStyle(component) : GetStyle(component, styleName);
            if (style == null)
            {
                style = OnStyleNotExist(styleName);
                if (style != null)
                {
                    Styles.Add(styleName, style);
                }
            }
            return style;
        }

        /// <summary>
        /// Returns null for a null component; otherwise it resolves the component's key and finds
        /// or creates the style without applying it.
        /// </summary>
        public UIStyle GetStyle(object component)
        {
            if (component == null)
                return null;

            object styleName = OnSelectStyleName(component);
            return GetStyle(component, styleName);
        }

        /// <summary>
        /// Lookup only: unlike GetStyle it never calls OnStyleNotExist or adds to Styles, so it
        /// returns null for a key not yet seen. The component must not be null, because
        /// OnSelectStyleName calls GetType on it.
        /// </summary>
        internal UIStyle GetExistingStyle(object component)
        {
            UIStyle style = null;
            object styleName = OnSelectStyleName(component);
            if (!Styles.TryGetValue(styleName, out style))
            {
                return null;
            }
            return style;
        }

        /// <summary>
        /// Finds the cached style for styleName or creates one through OnStyleNotExist and adds it;
        /// it returns null only when OnStyleNotExist does, which the base implementation never
        /// does.
        /// </summary>
        public UIStyle GetStyle(object component, object styleName)
        {
            UIStyle style = null;
            if (!Styles.TryGetValue(styleName, out style))
            {
                style = OnStyleNotExist(styleName);
                if (style == null)
                {
                    return null;
                }
                Styles.Add(styleName, style);
            }
            return style;
        }

        /// <summary>
        /// A non-empty StyleName from an IStyleElement takes priority. Every other component,
        /// including an IStyleElement with a null or empty StyleName, is keyed by
        /// GetType().ToString(), the full type name, so all such instances of one type share a
        /// style.
        /// </summary>
        protected virtual object OnSelectStyleName(object component)
        {
            IStyleElement element = component as IStyleElement;
            if (element != null && !string.IsNullOrEmpty(element.StyleName))
            {
                return element.StyleName;
            }
            return component.GetType().ToString();
        }

        /// <summary>
        /// The base version returns a new empty UIStyle tied to this theme for any key; the
        /// argument is the missing key, which an override can use to build a specific style.
        /// </summary>
        protected virtual UIStyle OnStyleNotExist(object obj)
        {
            return new UIStyle(this);
        }
        //resource images

        internal void ResetResourceImages()
        {
            // Drops the cached roller background and bitmap arrays without disposing them, so the
            // next read rebuilds them from the current image mappings, for example after SetImage.
            // m_resourceImages itself is kept.
            m_rollerBkgnd = null;
            m_checkBoxBitmaps = null;
            m_radioBoxBitmaps = null;
            m_switchBtnBitmaps = null;
        }

        internal System.Drawing.Bitmap[] CheckBoxBitmaps
        {
            get
            {
                // Slots are filled in a fixed order, 0 on, 1 off, 2 disabled and 3 indeterminated,
                // so readers index by position; all four load together on first read.
                if (m_checkBoxBitmaps == null)
                {
                    m_checkBoxBitmaps = new System.Drawing.Bitmap[4];
                    m_checkBoxBitmaps[0] = LoadImage(ResourceImagesName.CheckBoxOn);
                    m_checkBoxBitmaps[1] = LoadImage(ResourceImagesName.CheckBoxOff);
                    m_checkBoxBitmaps[2] = LoadImage(ResourceImagesName.CheckBoxDisabled);
                    m_checkBoxBitmaps[3] = LoadImage(ResourceImagesName.CheckBoxIndeterminated);
                }
                return m_checkBoxBitmaps;
            }
        }

        internal System.Drawing.Bitmap[] SwitchButtonBitmaps
        {
            get
            {
                if (m_switchBtnBitmaps == null)
                {
                    m_switchBtnBitmaps = new System.Drawing.Bitmap[4];
                    m_switchBtnBitmaps[0] = LoadImage(ResourceImagesName.SwitchOn);
                    m_switchBtnBitmaps[1] = LoadImage(ResourceImagesName.SwitchOff);
                    m_switchBtnBitmaps[2] = LoadImage(ResourceImagesName.SwitchOff);
                }
                return m_switchBtnBitmaps;
            }
        }

        internal System.Drawing.Bitmap[] RadioButtonBitmaps
        {
            get
            {
                // Fills slot 0 with on, 1 with off and 2 with disabled, in that order, on first
                // read.
                if (m_radioBoxBitmaps == null)
                {
                    m_radioBoxBitmaps = new System.Drawing.Bitmap[4];
                    m_radioBoxBitmaps[0] = LoadImage(ResourceImagesName.RadioBoxOn);
                    m_radioBoxBitmaps[1] = LoadImage(ResourceImagesName.RadioBoxOff);
                    m_radioBoxBitmaps[2] = LoadImage(ResourceImagesName.RadioBoxDisabled);
                }
                return m_radioBoxBitmaps;
            }
        }

        /// <summary>
        /// Looks for a per-theme override first and otherwise uses UIThemeManager's shared images.
        /// For example, CheckBoxOn becomes the key "Controls.CheckBoxOn"; if SetImage mapped that
        /// key its image is used, and otherwise the shared CheckBoxOn image is loaded.
        /// </summary>
        internal System.Drawing.Bitmap LoadImage(ResourceImagesName name)
        {
            System.Drawing.Bitmap res = null;

            if (m_resourceImages != null)
            {
                string key = "Controls." + name.ToString();
                if (m_resourceImages.ContainsImage(key))
                {
                    res = m_resourceImages.GetImage(key);
                }
            }
            if (res == null)
            {                
                res = UIThemeManager.ResourceImages.LoadImage(name);
            }
            return res;
        }

        /// <summary>
        /// Creates the per-theme image manager on the first mapping and uses the same
        /// "Controls.&lt;name&gt;" key that LoadImage reads. Bitmaps already cached keep their old
        /// images until ResetResourceImages clears them.
        /// </summary>
        internal void SetImage(ResourceImagesName name, string path, System.Drawing.Size dpi)
        {
            string key = "Controls." + name.ToString();

            if (m_resourceImages == null)
            {
                m_resourceImages = new Renvaren.ImageManager.ImageManager(typeof(Renvaren.UIElements.Resources.ElementImageManager));    
            }
            m_resourceImages.AddImageFileMapping(key, dpi, path);
        }

        internal RollerBkgnd RollerBkgnd
        {
            get
            {
                if (m_rollerBkgnd == null)
                {
                    // Passing -1 skips the fixed-height branch of CreateRollerBkgnd, so the cached
                    // background comes from a mapped image or from UIThemeManager.
                    m_rollerBkgnd = CreateRollerBkgnd(-1);
                }           
                return m_rollerBkgnd;
            }
        }

        /// <summary>
        /// A positive h builds a background of that height from m_themeStyle.Roller and takes
        /// precedence over any mapped image. An h of zero or less uses the mapped
        /// "Controls.RollerBkgnd" image when one exists, and otherwise asks UIThemeManager for one
        /// that matches the Roller settings. Only the h &lt;= 0 result is cached, by RollerBkgnd.
        /// </summary>
        internal RollerBkgnd CreateRollerBkgnd(int h)
        {
            System.Drawing.Bitmap res = null;

            if (m_resourceImages != null)
            {
                string key = "Controls." + ResourceImagesName.RollerBkgnd.ToString();
                if (m_resourceImages.ContainsImage(key))
                {
                    res = m_resourceImages.GetImage(key);
                }
            }

            if (h > 0)
            {
                return new RollerBkgnd(h, m_themeStyle.Roller);
            }
            else if (res != null)
            {
                return new RollerBkgnd(res);
            }
            else
            {
                return UIThemeManager.ResourceImages.GetRollerBkgnd(m_themeStyle.Roller);
            }
        }

        
        #region Static Event handlers

        /// <summary>
        /// The handlers below are static and keep no theme state, so one registered delegate serves
        /// every element. A setter acts only on the element types it tests for and ignores all
        /// others, and most setters cast value without checking it, so a value of the wrong type
        /// throws InvalidCastException.
        /// </summary>
        private static void OnSetHeight(object obj, object value)
        {
            if (obj is UIBaseComboBox)
            {
                ((UIRoller)obj).Height = (int) value;
            }
        }

        private static void OnSetColorBoxSize(object obj, object value)
        {
            if (obj is UIColorList)
            {
                ((UIColorList)obj).ColorBoxSize = (System.Drawing.Size)value;
            }
            if (obj is UIColorRoller)
            {
                ((UIColorRoller)obj).ColorBoxSize = (System.Drawing.Size)value;
            }
            else if (obj is Renvaren.UIElements.Templates.UIColorItem)
            {
                ((Renvaren.UIElements.Templates.UIColorItem)obj).ColorBoxSize = (System.Drawing.Size)value;
            } 
        }

        private static void OnSetColorBoxLayout(object obj, object value)
        {
            if (obj is Renvaren.UIElements.Templates.UIColorItem)
            {
                ((Renvaren.UIElements.Templates.UIColorItem)obj).ColorBoxLayout = (ElementLayout)value;
            } 
        }

        private static void OnSetColorLabelLayout(object obj, object value)
        {
            if (obj is Renvaren.UIElements.Templates.UIColorItem)
            {
                ((Renvaren.UIElements.Templates.UIColorItem)obj).LabelLayout = (ElementLayout)value;
            }
        }

        private static void OnSetTriangleColor(object obj, object value)
        {
            // UIBaseComboBox is tested first, so the nested arrow element gets the color only when
            // obj is not a combo box.
            if (obj is UIBaseComboBox)
            {
                ((UIBaseComboBox)obj).TriangleColor = (System.Drawing.Color)value;
            }
            else if (obj is UIBaseComboBox.UIArrowElement)
            {
                ((UIBaseComboBox.UIArrowElement)obj).TriangleColor = (System.Drawing.Color)value;
            }  
        }

        private static void OnSetScrollSize(object obj, object value)
        {
            if (obj is UIBaseScroller)
            {
                ((UIBaseScroller)obj).ScrollSize = (int)value;
            }
        }

        private static void OnSetCellPadding(object obj, object value)
        {
            if (obj is UIListView)
            {
                ((UIListView)obj).CellPadding = (Thickness)value;
            }
        }

        /// <summary>
        /// The theme's brush is passed to the existing Tracker's Copy method rather than assigned;
        /// OnRollerBackground, by contrast, stores the given brush itself.
        /// </summary>
        private static void OnSetTracker(object obj, object value)
        {
            if (obj is UIScrollIndicator)
            {
                ((UIScrollIndicator)obj).Tracker.Copy((UIBrush)value);
            }
        }

        private static void OnSetSelectedDot(object obj, object value)
        {
            if (obj is UIPageIndicator)
            {
                ((UIPageIndicator)obj).SelectedDot.Copy((UIBrush)value);
            }
        }

        private static void OnSetUnselectedDot(object obj, object value)
        {
            if (obj is UIPageIndicator)
            {
                ((UIPageIndicator)obj).UnselectedDot.Copy((UIBrush)value);
            }
        }

        /// <summary>
        /// The types are tested in order, and only the first match is set.
        /// </summary>
        private static void OnSetDefaultValueColor(object obj, object value)
        {
            if (obj is UIDateTimeValueRoller)
            {
                ((UIDateTimeValueRoller)obj).DefaultValueColor = (System.Drawing.Color)value;
            }
            else if (obj is UIDateTimeLabel)
            {
                ((UIDateTimeLabel)obj).DefaultValueColor = (System.Drawing.Color)value;
            }
            else if (obj is UIDateTimeRoller)
            {
                ((UIDateTimeRoller)obj).DefaultValueColor = (System.Drawing.Color)value;
            }
        }

        private static void OnSelectedForeColor(object obj, object value)
        {
            if (obj is UIRollerPanel)
            {
                ((UIRollerPanel)obj).SelectedForeColor = (System.Drawing.Color)value;
            }
            else if (obj is UIListView)
            {
                ((UIListView)obj).SelectedForeColor = (System.Drawing.Color)value;
            }
        }

        private static void OnSelectedFont(object obj, object value)
        {
            if (obj is UIListView)
            {
                ((UIListView)obj).SelectedFont = (System.Drawing.Font)value;
            }
        }

        private static void OnSelectedBackColor(object obj, object value)
        {
            if (obj is UIListView)
            {
                ((UIListView)obj).SelectedBackColor = (System.Drawing.Color)value;
            }
        }

        private static void OnTitleBackColor(object obj, object value)
        {
            if (obj is UIRollerPanel)
            {
                ((UIRollerPanel)obj).TitleBackColor = (System.Drawing.Color)value;
            }
        }

        private static void OnTitleForeColor(object obj, object value)
        {
            if (obj is UIRollerPanel)
            {
                ((UIRollerPanel)obj).TitleForeColor = (System.Drawing.Color)value;
            }
        }

        private static void OnTitleFont(object obj, object value)
        {
            if (obj is UIRollerPanel)
            {
                ((UIRollerPanel)obj).TitleFont = (System.Drawing.Font)value;
            }
        }

        private static void OnProgressBackground(object obj, object value)
        {
            if (obj is UIProgressBar)
            {
                // A Color sets a solid BackColor and a GradientColor sets the Gradient; any other
                // value type is ignored.
                if (value is System.Drawing.Color)
                {
                    ((UIProgressBar)obj).ProgressBackground.BackColor = (System.Drawing.Color)value;
                }
                else if (value is Renvaren.Drawing.GradientColor)
                {
                    ((UIProgressBar)obj).ProgressBackground.Gradient = (Renvaren.Drawing.GradientColor)value;
                }
            }
        }

        private static void OnProgressFill(object obj, object value)
        {
            if (obj is UIProgressBar)
            {
                // Works like OnProgressBackground and also accepts a UIBrush value, which is
                // copied into ProgressFill through its UIBrush Copy method.
                if (value is System.Drawing.Color)
                {
                    ((UIProgressBar)obj).ProgressFill.BackColor = (System.Drawing.Color)value;
                }
                else if (value is Renvaren.Drawing.GradientColor)
                {
                    ((UIProgressBar)obj).ProgressFill.Gradient = (Renvaren.Drawing.GradientColor)value;
                }
                else if (value is UIBrush)
                {
                    ((UIBrush)((UIProgressBar)obj).ProgressFill).Copy((UIBrush)value);
                }
            }
        }

        private static void OnRollerBackground(object obj, object value)
        {
            // Assigns the brush object itself, so the panel holds the instance that came from the
            // theme.
            if (obj is UIRollerPanel)
            {
                ((UIRollerPanel)obj).RollerBackground = (UIBrush)value;
            }
        }

        /// <summary>
        /// Covers the three date-time elements plus UIDateTimePicker, tests them in order and sets
        /// only the first match; OnSundayColor follows the same pattern.
        /// </summary>
        private static void OnSaturdayColor(object obj, object value)
        {
            if (obj is UIDateTimeValueRoller)
            {
                ((UIDateTimeValueRoller)obj).SaturdayColor = (System.Drawing.Color)value;
            }
            else if (obj is UIDateTimeLabel)
            {
                ((UIDateTimeLabel)obj).SaturdayColor = (System.Drawing.Color)value;
            }
            else if (obj is UIDateTimeRoller)
            {
                ((UIDateTimeRoller)obj).SaturdayColor = (System.Drawing.Color)value;
            }
            else if (obj is UIDateTimePicker)
            {
                ((UIDateTimePicker)obj).SaturdayColor = (System.Drawing.Color)value;
            }
        }

        private static void OnSundayColor(object obj, object value)
        {
            if (obj is UIDateTimeValueRoller)
            {
                ((UIDateTimeValueRoller)obj).SundayColor = (System.Drawing.Color)value;
            }
            else if (obj is UIDateTimeLabel)
            {
                ((UIDateTimeLabel)obj).SundayColor = (System.Drawing.Color)value;
            }
            else if (obj is UIDateTimeRoller)
            {
                ((UIDateTimeRoller)obj).SundayColor = (System.Drawing.Color)value;
            }
            else if (obj is UIDateTimePicker)
            {
                ((UIDateTimePicker)obj).SundayColor = (System.Drawing.Color)value;
            }
        }

        /// <summary>
        /// Getter handlers return a sub-object of the element, here a segmented control's
        /// ItemTemplate, and null for any other element.
        /// </summary>
        private static object OnGetItemTemplate(object obj)
        {
            if (obj is UISegmentedButtons)
            {
                return ((UISegmentedButtons)obj).ItemTemplate;
            }
            return null;
        }

        private static object OnGetDataTemplate(object obj)
        {
            if (obj is UIListView)
            {
                return ((UIListView)obj).DataTemplate;
            }
            return null;
        }

        private static object OnGetSelectedDataTemplate(object obj)
        {
            if (obj is UIListView)
            {
                return ((UIListView)obj).SelectedDataTemplate;
            }
            return null;
        }

        private static object OnGetRowTemplate(object obj)
        {
            if (obj is UIOptionView)
            {
                return ((UIOptionView)obj).RowTemplate;
            }
            return null;
        }

        private static object OnGetSelectedRowTemplate(object obj)
        {
            if (obj is UIOptionView)
            {
                return ((UIOptionView)obj).SelectedRowTemplate;
            }
            return null;
        }

        private static object OnColorListElement(object obj)
        {
            if (obj is UIColorForm)
            {
                return ((UIColorForm)obj).ColorListElement;
            }           
            return null;
        }

        /// <summary>
        /// UIRoller exposes its title as TitleTemplate and UIDateTimeForm as Title; both are
        /// returned under the single "Title" property name.
        /// </summary>
        private static object OnGetTitle(object obj)
        {
            if (obj is UIRoller)
            {
                return ((UIRoller)obj).TitleTemplate;
            }
            else if (obj is UIDateTimeForm)
            {
                return ((UIDateTimeForm)obj).Title;
            }
            return null;
        }

        /// <summary>
        /// Only a UIOptionRow is affected; value must be a UIText, which is passed to
        /// SetStyleLabelText rather than set as a property.
        /// </summary>
        private static void OnSetLabelText(object obj, object value)
        {
            if (obj is UIOptionRow)
            {
                ((UIOptionRow)obj).SetStyleLabelText((UIText)value);
                return;
            }
        }
        #endregion

    }

}
