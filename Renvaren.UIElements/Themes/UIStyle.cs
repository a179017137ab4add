/*
 * Stores theme style values as an ordered list of named entries and applies them to UI components.
 * UIStyle decodes recognised entries lazily, from an index that moves forward, into a shared
 * UIElementAppearance and into plain fields (padding, size, alignment, rounded corners). Those
 * decoded entries are marked known. Entries still unknown are pushed onto components by name
 * through the theme's styled properties or through property descriptors. ApplyStyle runs the
 * parent chain first, then this style's appearance, then its unknown entries, so the closest style
 * wins. Load and Save read and write the same values as XML elements and attributes through
 * ThemeReader and ThemeWriter. ElementToStyle and StyleToElement move an appearance between an
 * element and a style.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Collections;
using System.Xml;

using Renvaren.Drawing;
using Renvaren.UIElements.Internals;

namespace Renvaren.UIElements.Themes
{
	/// <summary>
	/// Base class of UI element appearance of UI Elements.
	/// </summary>
	public class UIBaseStyle : IDisposable, IDictionary
	{
        /// <summary>
        /// Converts a length given at 96 DPI to device pixels with integer math, truncating: at 120
        /// DPI, 10 becomes 10*120/96 = 1200/96 = 12.
        /// </summary>
        internal static int DPIScaleX(int x)
        {
            return x * DeviceDPI.Width / 96;
        }
        internal static int DPIScaleY(int y)
        {
            return y * DeviceDPI.Height / 96;
        }

        /// <summary>
        /// Read once when the type is initialised, so later DPI changes are not seen by DPIScaleX
        /// and DPIScaleY.
        /// </summary>
        internal static Size DeviceDPI = GraphicsEx.CurrentDpi;

        /// <summary>
        /// SomeUnknownProperty in these flags tells ApplyStyle whether any entry must still go
        /// through SetProperty.
        /// </summary>
        internal InternalStyleFlags m_flags;
        /// <summary>
        /// Entries below this index have already passed through the decoding in
        /// UIStyle.UIBaseAppearance; entries at or above it are still pending.
        /// </summary>
        protected int m_lastDecodedIndex;

        /// <summary>
        /// Kept in insertion order and may hold several entries with one name; Get and Set only
        /// ever reach the first of them.
        /// </summary>
        protected List<StyleValue> m_styleValues = new List<StyleValue>();

        public virtual void Dispose()
        {
            return;
        }

        /// <summary>
        /// Appends without looking for an existing name, so a duplicate is only reachable by
        /// decoding and by SetProperty, not by Get or Set.
        /// </summary>
        public void Add(string propertyName, object value)
        {
            m_styleValues.Add(new StyleValue(propertyName, value));
        }

        /// <summary>
        /// Linear search with a case-sensitive string.Compare; null is returned both for a missing
        /// name and for a stored null value.
        /// </summary>
        public object Get(string propertyName)
        {
            unchecked
            {
                int count = m_styleValues.Count;
                for (int i = 0; i < count; i++)
                {
                    StyleValue sv = m_styleValues[i];
                    if (string.Compare(propertyName, sv.Name) == 0)
                    {
                        return sv.Value;
                    }
                }
            }
            return null;
        }

        /// <summary>
        /// Replaces the first entry with this name or appends a new one, and returns the value
        /// passed in so callers can chain on it.
        /// </summary>
        public object Set(string propertyName, object value)
        {
            unchecked
            {
                int count = m_styleValues.Count;
                for (int i = 0; i < count; i++)
                {
                    StyleValue sv = m_styleValues[i];
                    if (string.Compare(propertyName, sv.Name) == 0)
                    {
                        // Moves the decode point back so the changed entry is decoded again;
                        // the entry is replaced by a fresh one, so it is not marked known and
                        // styles sharing the old entry keep their value.
                        if (m_lastDecodedIndex > i)
                            m_lastDecodedIndex = i;
                        m_styleValues[i] = new StyleValue(propertyName, value);
                        return value;
                    }
                }
            }
            m_styleValues.Add(new StyleValue(propertyName, value));
            return value;
        }

        /// <summary>
        /// The new list holds the same StyleValue objects as src, so KnownProperty and the cached
        /// Property on each entry are shared with src. Resetting the flags and the decode index
        /// makes the next decoding pass start from the first entry.
        /// </summary>
        internal virtual void Copy(UIBaseStyle src)
        {
            m_styleValues.Clear();
            unchecked
            {
                int count = src.m_styleValues.Count;
                for (int i = 0; i < count; i++)
                {
                    m_styleValues.Add(src.m_styleValues[i]);
                }
            }
            m_flags = InternalStyleFlags.Empty;
            m_lastDecodedIndex = 0;
        }

        /// <summary>
        /// The base style reads nothing; UIStyle overrides this to parse its XML element.
        /// </summary>
        internal virtual void  Load(ThemeReader reader)
        {
        }

        /// <summary>
        /// Writes a "Style" element named by the caller and nothing at all for an empty style.
        /// Nested styles recurse under their entry name, and every other value is handed to
        /// ThemeWriter.Write.
        /// </summary>
        internal virtual void Save(ThemeWriter writer, string name)
        {
            int len = m_styleValues.Count;

            if (len == 0)
                return;

            XmlWriter xml = writer.Xml;
            xml.WriteStartElement("Style");
            xml.WriteAttributeString("Name", name);

            unchecked
            {
                for (int i = 0; i < len; i++)
                {
                    StyleValue sv = m_styleValues[i];

                    if (sv == null)
                        continue;

                    if (sv.Value is UIBaseStyle)
                    {
                        ((UIBaseStyle)sv.Value).Save(writer, sv.Name);
                    }
                    else
                    {
                        writer.Write(sv);
                    }
                }
            }
            xml.WriteEndElement();
        }

        /// <summary>
        /// One named entry. KnownProperty is set once decoding has moved the value into the
        /// appearance or a field, so ApplyStyle and Save skip the entry. Property caches the styled
        /// property that SetProperty resolves on first use.
        /// </summary>
        internal protected class StyleValue
        {
            public string Name;
            public object Value;
            public bool KnownProperty;

            public UIStyledProperty Property;
            public StyleValue(string name, object value)
            {
                Name = name;
                Value = value;
                Property = null;
            }

        }

        #region IDictionary Members

        /// <summary>
        /// Reads through Get and writes through Set, so assigning to a missing name appends an
        /// entry.
        /// </summary>
        public object this[string propertyName]
        {
            get
            {
                return Get(propertyName);
            }
            set
            {
                Set(propertyName, value);
            }
        }

        #endregion

        #region IDictionary Members

        /// <summary>
        /// Equality stays reference equality; the overrides only forward to object.
        /// </summary>
        public override bool Equals(object obj)
        {
            return base.Equals(obj);
        }

        public override int GetHashCode()
        {
            return base.GetHashCode();
        }

        /// <summary>
        /// Keys of any type are turned into strings with Convert.ToString before being appended.
        /// </summary>
        void IDictionary.Add(object key, object value)
        {
            Add(Convert.ToString(key), value);
        }

        void IDictionary.Clear()
        {
            throw new NotImplementedException();
        }

        bool IDictionary.Contains(object key)
        {
            throw new NotImplementedException();
        }

        IDictionaryEnumerator IDictionary.GetEnumerator()
        {
            throw new NotImplementedException();
        }

        bool IDictionary.IsFixedSize
        {
            get { throw new NotImplementedException(); }
        }

        bool IDictionary.IsReadOnly
        {
            get { throw new NotImplementedException(); }
        }

        ICollection IDictionary.Keys
        {
            get { throw new NotImplementedException(); }
        }

        void IDictionary.Remove(object key)
        {
            throw new NotImplementedException();
        }

        ICollection IDictionary.Values
        {
            get { throw new NotImplementedException(); }
        }

        /// <summary>
        /// Converts the key to a string and forwards to the string indexer, with the same
        /// append-on-set rule.
        /// </summary>
        object IDictionary.this[object key]
        {
            get
            {
                return this[Convert.ToString(key)];
            }
            set
            {
                this[Convert.ToString(key)] = value;
            }
        }

        void ICollection.CopyTo(Array array, int index)
        {
            throw new NotImplementedException();
        }

        int ICollection.Count
        {
            get { throw new NotImplementedException(); }
        }

        bool ICollection.IsSynchronized
        {
            get { throw new NotImplementedException(); }
        }

        object ICollection.SyncRoot
        {
            get { throw new NotImplementedException(); }
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            throw new NotImplementedException();
        }

        #endregion
    }


	/// <summary>
	/// A specialized class holding general Pocket UI theme settings. 
	/// </summary>
	public class UIStyle: UIBaseStyle
    {
        #region private variables

        /// <summary>
        /// Applied to a component before this style, so values here override the parent's.
        /// </summary>
        protected UIStyle m_parent;
        /// <summary>
        /// Supplies StyledProperties to SetProperty and the palette returned by Colors; null for
        /// Empty.
        /// </summary>
        private UITheme m_theme;
        /// <summary>
        /// Created lazily. Several elements may point at this same object after StyleToElement.
        /// </summary>
        private UIElementAppearance m_baseAppearance;
        internal Thickness m_padding = Thickness.Empty;
        /// <summary>
        /// Default size, taken from a "Size" entry or from DefaultWidth/DefaultHeight attributes;
        /// each side is only saved when it is greater than zero.
        /// </summary>
        internal Size Size = Size.Empty;
        internal Alignment m_textAlignment = Alignment.TopLeft;
        internal RoundedCornerStyles m_roundedCornerStyles = RoundedCornerStyles.All;
        /// <summary>
        /// Zero counts as unset: IsModified and Save both ignore it.
        /// </summary>
        internal short m_roundedCornerRadius;

        #endregion

        /// <summary>
        /// A static blank object instance.
        /// </summary>
        public static UIStyle Empty = new UIStyle((UITheme)null);

        #region Constructors

        /// <summary>
        /// Constructs a new general UIStyle object.
        /// </summary>
        /// <param name="theme">The associated theme</param>
        public UIStyle(UITheme theme)
        {
            m_theme = theme;
        }

        /// <summary>
        /// Takes the parent's theme, so parent must not be null.
        /// </summary>
        public UIStyle(UIStyle parent)
        {
            m_parent = parent;
            m_theme = parent.m_theme;
        }

        #endregion

        #region Public Methods

        public UIStyle Parent
        {
            get { return m_parent; }
        }

        /// <summary>
        /// After the list copy, a UIStyle source also replaces this style's appearance with a clone
        /// owned by this style and copies the scalar fields. For any other source the existing
        /// appearance is kept.
        /// </summary>
        internal override void Copy(UIBaseStyle src)
        {
            base.Copy(src);
            if (src is UIStyle)
            {
                UIStyle srcStyle = (UIStyle)src;
                if (m_baseAppearance != null)
                {
                    m_baseAppearance.Dispose();
                    m_baseAppearance = null;
                }

                m_padding = srcStyle.m_padding;
                Size = srcStyle.Size;
                m_textAlignment = srcStyle.m_textAlignment;
                m_roundedCornerStyles = srcStyle.m_roundedCornerStyles;
                m_roundedCornerRadius = srcStyle.m_roundedCornerRadius;
                if (srcStyle.m_baseAppearance != null)
                {
                    m_baseAppearance = srcStyle.m_baseAppearance.Clone(this);
                }
            }
        }

        /// <summary>
        /// The key is the type's ToString() text. A new entry is always appended, holding a child
        /// style that shares this theme but has no parent.
        /// </summary>
        public UIStyle AddElementStyle(Type propertyName)
        {
            UIStyle style = new UIStyle(m_theme);
            m_styleValues.Add(new StyleValue(propertyName.ToString(), style));
            return style;
        }

        /// <summary>
        /// An existing UIStyle under this name is returned; otherwise a new UIStyle is created and
        /// replaces any other value under this name.
        /// </summary>
        public UIStyle GetOrCreateElementStyle(Type propertyName)
        {
            object existing = Get(propertyName.ToString());
            if (existing is UIStyle)
                return (UIStyle)existing;
            // Set replaces the non-style value under this name, or appends, and hands back the new
            // style.
            return (UIStyle)Set(propertyName.ToString(), new UIStyle(m_theme));
        }

        public UIStyle AddElementStyle(string propertyName)
        {
            UIStyle style = new UIStyle(m_theme);
            m_styleValues.Add(new StyleValue(propertyName, style));
            return style;
        }

        /// <summary>
        /// Unlike the Type overload, this always calls Set. A nested style already stored under the
        /// name is therefore replaced by an empty one.
        /// </summary>
        public UIStyle GetOrCreateElementStyle(string propertyName)
        {
            return (UIStyle)Set(propertyName, new UIStyle(m_theme));
        }

        /// <summary>
        /// The returned style stays live in the list. Under a state name such as "NormalBackground"
        /// it is decoded into the appearance; under any other name it is passed to SetProperty.
        /// </summary>
        public UIBrushStyle AddBrushStyle(string propertyName)
        {
            UIBrushStyle style = new UIBrushStyle();
            m_styleValues.Add(new StyleValue(propertyName, style));
            return style;
        }

        public UITextStyle AddTextStyle(string propertyName)
        {
            UITextStyle style = new UITextStyle();
            m_styleValues.Add(new StyleValue(propertyName, style));
            return style;
        }

        /// <summary>
        /// A null component is ignored. The descriptor collection starts empty and is filled at
        /// most once for this component, then reused along the parent chain.
        /// </summary>
        public void ApplyStyle(object component)
        {
            if (component == null)
                return;

            PropertyDescriptorCollection pdc = null;
            ApplyStyle(component, ref pdc);
        }

        /// <summary>
        /// Order matters: the parent is applied first, then the appearance and OnApplyStyle, then
        /// the unknown entries. Each later step can overwrite an earlier one.
        /// </summary>
        protected void ApplyStyle(object component, ref PropertyDescriptorCollection pdc)
        {
            UIElement element = component is UIElement ? (UIElement)component : null;

            if (m_parent != null)
                m_parent.ApplyStyle(component,ref pdc);

            if (element != null)
            {
                // The flag stays set on the element for the whole application and is cleared at
                // the end.
                element.StyleApplying = true;

                // On the first application only, the element fills a fresh appearance with its
                // defaults. Padding, corners and alignment are then captured from that element.
                // Later applications reuse these values.
                if (m_baseAppearance == null)
                {
                    m_baseAppearance = new UIElementAppearance(this);
                    element.SetDefaultAppearance(m_baseAppearance, this);
                    // No entry has been checked against this new appearance yet, so any entry
                    // makes the loop below run; entries already marked known are skipped there.
                    if (m_styleValues.Count > 0)
                        m_flags |= InternalStyleFlags.SomeUnknownProperty;
                    else
                        m_flags &= ~InternalStyleFlags.SomeUnknownProperty;
                    m_padding = element.Padding;
                    m_roundedCornerStyles = element.RoundedCornerStyles;
                    m_roundedCornerRadius = element.m_roundedCornerRadius;
                    if (element is UIControl)
                    {
                        m_textAlignment = ((UIControl)element).TextAlignment;
                    }
                }
                // A palette is built from the background colour, for example one whose BackColor
                // is dark. It is applied once, and AppearanceStyle is then reset to Default so
                // later applications do not repeat it.
                if (m_baseAppearance.AppearanceStyle != AppearanceStyle.Default && m_baseAppearance.AppearanceStyle != AppearanceStyle.None)
                {
                    UIThemeStyle ts = new UIThemeStyle(m_baseAppearance.Background.BackColor);
                    ts.Style = m_baseAppearance.AppearanceStyle;
                    element.SetAppearanceStyle(m_baseAppearance, ts);
                    m_baseAppearance.AppearanceStyle = AppearanceStyle.Default;
                }

                element.OnApplyStyle(this);
            }

            // Entries are applied in list order, so for a repeated name the later entry's value is
            // the one left on the component.
            if ((m_flags & InternalStyleFlags.SomeUnknownProperty) != 0)
            {
                int count = m_styleValues.Count;
                for (int i = 0; i < count; ++i)
                {
                    StyleValue sv = m_styleValues[i];
                    if (sv == null || sv.KnownProperty)
                        continue;

                    SetProperty(component, sv, ref pdc);
                }
            }

            if (element != null)
            {
                element.StyleApplying = false;
            }
        }

        /// <summary>
        /// Captures the element into this style and drops all stored entries. When the element owns
        /// its appearance, that appearance's contents move into the style's appearance and the
        /// element is switched to the shared one. From then on the element and the style share one
        /// object.
        /// </summary>
        internal void ElementToStyle(UIElement element)
        {
            if (m_styleValues.Count > 0)
            {
                m_styleValues.Clear();
            }

            if (m_baseAppearance == null)
            {
                m_baseAppearance = new UIElementAppearance(this);
            }
            m_padding = element.Padding;
            m_roundedCornerStyles = element.RoundedCornerStyles;
            m_roundedCornerRadius = (short)element.RoundedCornerRadius;

            if (element.m_baseAppearance.Owner == element)
            {
                m_baseAppearance.Move(element.m_baseAppearance);
                element.DisposeAppearence();
                element.m_baseAppearance = m_baseAppearance;
            }

            if (element is UIControl)
            {
                m_textAlignment = ((UIControl)element).TextAlignment;
            }
        }

        /// <summary>
        /// The reverse of ElementToStyle. Cached draw objects are reset, the scalar fields are
        /// copied, an appearance the element owns is disposed, and the element then points at this
        /// style's appearance.
        /// </summary>
        internal void StyleToElement(UIElement element)
        {
            element.ResetActualDrawObjects(DrawObjects.Flags.DrawChanged);

            element.Padding = m_padding;
            element.RoundedCornerStyles = m_roundedCornerStyles;
            element.m_roundedCornerRadius = m_roundedCornerRadius;

            if (element is UIControl)
            {
                ((UIControl)element).m_textAlignment = m_textAlignment;
            }

            if (element.m_baseAppearance.Owner == element)
            {
                element.DisposeAppearence();
            }
            element.m_baseAppearance = m_baseAppearance;
        }

        #endregion

        #region Public Properties used for settings theme values

        /// <summary>
        /// Each state accessor goes through UIBaseAppearance, so pending entries are decoded before
        /// the value is read.
        /// </summary>
        public UIBrush NormalBackground
        {
            get
            {
                return UIBaseAppearance.ValidBackground(ElementState.Normal);
            }
        }

        public UIBrush FocusedBackground
        {
            get
            {
                return UIBaseAppearance.ValidBackground(ElementState.Focused);
            }
        }

        public UIBrush DisabledBackground
        {
            get
            {
                return UIBaseAppearance.ValidBackground(ElementState.Disabled);
            }
        }

        public UIBrush PressedBackground
        {
            get
            {
                return UIBaseAppearance.ValidBackground(ElementState.Pressed);
            }
        }

        public UIText NormalText
        {
            get
            {
                return UIBaseAppearance.ValidText(ElementState.Normal);
            }
        }

        public UIText FocusedText
        {
            get
            {
                return UIBaseAppearance.ValidText(ElementState.Focused);
            }
        }

        public UIText DisabledText
        {
            get
            {
                return UIBaseAppearance.ValidText(ElementState.Disabled);
            }
        }

        public UIText PressedText
        {
            get
            {
                return UIBaseAppearance.ValidText(ElementState.Pressed);
            }
        }

        #endregion

        /// <summary>
        /// Falls back to the shared default palette when the style has no theme.
        /// </summary>
        internal UIThemeStyle Colors
        {
            get
            {
                return m_theme == null ? UIThemeStyle.Default : m_theme.m_themeStyle;
            }
        }

        /// <summary>
        /// Indexed by (int)ElementState in loops from Normal to Focused. The name order must match
        /// ElementState's numeric values, or states would be paired with the wrong names.
        /// </summary>
        private static string[] bkgndNames = new string[] { "NormalBackground", "PressedBackground", "DisabledBackground", "FocusedBackground" };
        private static string[] txtNames = new string[] { "NormalText", "PressedText", "DisabledText", "FocusedText" };

        /// <summary>
        /// Decodes only entries from m_lastDecodedIndex onward. For example, with [NormalBackground
        /// brush style, "Foo"=5] the brush becomes the Normal background and is marked known. "Foo"
        /// stays unknown and sets SomeUnknownProperty, and the index moves to 2. A later Add only
        /// decodes the new entry.
        /// </summary>
        internal UIElementAppearance UIBaseAppearance
        {
            get
            {
                if (m_baseAppearance == null)
                {
                    m_baseAppearance = new UIElementAppearance(this);
                }
                if (m_lastDecodedIndex < m_styleValues.Count)
                {
                    for (int i = m_lastDecodedIndex; i < m_styleValues.Count; i++)
                    {
                        StyleValue sv = m_styleValues[i];
                        if (!sv.KnownProperty)
                        {
                            if (sv.Value is UIBrushStyle)
                            {
                                UIBrushStyle brush = (UIBrushStyle)sv.Value;
                                for (ElementState state = ElementState.Normal; state <= ElementState.Focused; state++)
                                {
                                    // A brush style whose name matches no state name is left
                                    // unknown and reaches SetProperty instead.
                                    if (sv.Name == bkgndNames[(int)state])
                                    {
                                        m_baseAppearance.SetBackground(state, brush.Brush);
                                        sv.KnownProperty = true;
                                        break;
                                    }
                                }
                            }
                            else if (sv.Value is UITextStyle)
                            {
                                UITextStyle text = (UITextStyle)sv.Value;
                                for (ElementState state = ElementState.Normal; state <= ElementState.Focused; state++)
                                {
                                    if (sv.Name == txtNames[(int)state])
                                    {
                                        m_baseAppearance.SetText(state, text.Text);
                                        sv.KnownProperty = true;
                                        break;
                                    }
                                }
                            }
                            else if (string.Compare(sv.Name, "AppearanceStyle") == 0)
                            {
                                m_baseAppearance.AppearanceStyle = (AppearanceStyle)sv.Value;
                                sv.KnownProperty = true;
                            }
                            else if (string.Compare(sv.Name, "RoundedCornerRadius") == 0)
                            {
                                // The double cast unboxes, so the stored value must be a boxed
                                // int; any other boxed type throws InvalidCastException.
                                m_roundedCornerRadius = (short)(int)sv.Value;
                                sv.KnownProperty = true;
                            }
                            else if (string.Compare(sv.Name, "RoundedCornerStyles") == 0)
                            {
                                m_roundedCornerStyles = (RoundedCornerStyles)sv.Value;
                                sv.KnownProperty = true;
                            }
                            else if (string.Compare(sv.Name, "Padding") == 0)
                            {
                                m_padding = (Thickness)sv.Value;
                                sv.KnownProperty = true;
                            }
                            else if (string.Compare(sv.Name, "Size") == 0)
                            {
                                Size size = (Size)sv.Value;
                                Size = size;
                                sv.KnownProperty = true;
                            }
                            else if (string.Compare(sv.Name, "TextAlignment") == 0)
                            {
                                m_textAlignment = (Alignment)sv.Value;
                                sv.KnownProperty = true;
                            }
                        }
                        if (!sv.KnownProperty)
                            m_flags |= InternalStyleFlags.SomeUnknownProperty;
                    }
                    // Marks every current entry as visited; Set moves this back when it replaces
                    // an earlier entry.
                    m_lastDecodedIndex = m_styleValues.Count;
                }
                return m_baseAppearance;
            }
        }

        #region *** Save, Load ***

        /// <summary>
        /// Any appearance or any stored entry counts as a change. Otherwise the scalar fields are
        /// compared with their defaults; Size is not among the checks.
        /// </summary>
        private bool IsModified
        {
            get
            {
                if (m_baseAppearance != null || m_styleValues.Count>0)
                {
                    return true;
                }

                if (m_padding != Thickness.Empty
                    || m_textAlignment != Alignment.TopLeft
                    || m_roundedCornerStyles != RoundedCornerStyles.All
                    || m_roundedCornerRadius > 0)
                {
                    return true;
                }

                return false;
            }
        }

        /// <summary>
        /// Reads the current XML element. A UseDefine copy comes first, so the attributes and child
        /// elements can override it. The appearance is then fetched once, decoding pending entries,
        /// and is filled in place.
        /// </summary>
        internal override void Load(ThemeReader reader)
        {
            XmlReader r = reader.Xml;
            bool empty = r.IsEmptyElement;
            object o;
            string useDef = r.GetAttribute("UseDefine");
            // An unknown define name, or a define that is not a UIStyle, is ignored silently.
            if (useDef != null && reader.m_defines.TryGetValue(useDef, out o))
            {
                if (o is UIStyle)
                {
                    Copy((UIStyle)o);
                }
            }

            UIElementAppearance a = UIBaseAppearance;

            // With one attribute or fewer the loop is skipped, so a lone attribute is never read.
            if (r.AttributeCount > 1)
            {
                while (r.MoveToNextAttribute())
                {
                    switch (r.Name)
                    {
                        case "Name":
                            continue;
                        case "UseDefine":
                            continue;
                        case "DefaultWidth":
                            // Size is a field, so its Width and Height can be assigned in place.
                            Size.Width = Convert.ToInt32(r.Value);
                            continue;
                        case "DefaultHeight":
                            Size.Height = Convert.ToInt32(r.Value);
                            continue;
                        case "Padding":
                            m_padding.FromShortString(r.Value);
                            continue;
                        case "TextAlignment":
                            // Parsing is case-sensitive; an unknown name makes Enum.Parse throw.
                            m_textAlignment = (Alignment)Enum.Parse(typeof(Alignment), r.Value, false);
                            continue;
                        case "RoundedCornerStyles":
                            m_roundedCornerStyles = (RoundedCornerStyles)Enum.Parse(typeof(RoundedCornerStyles), r.Value, false);
                            continue;
                        case "RoundedCornerRadius":
                            m_roundedCornerRadius = (short)Convert.ToInt32(r.Value);
                            continue;
                    }
                    // Any other attribute is matched against the state names and resolved through
                    // the reader's defines. A missing define or an unmatched name is ignored.
                    string rName = r.Name;
                    for (ElementState state = ElementState.Normal; state <= ElementState.Focused; state++)
                    {
                        if (rName == bkgndNames[(int)state])
                        {
                            UIBrush new_b = reader.GetDefineBrush(r.Value);
                            if(new_b == null)
                                break;

                            a.SetBackground(state, new_b);
                            break;
                        }
                        else if (rName == txtNames[(int)state])
                        {
                            UIText new_t = reader.GetDefineText(r.Value);
                            if (new_t == null)
                                break;

                            a.SetText(state, new_t);
                            break;
                        }
                    }
                }
            }

            // A self-closing element has no children; reading on would consume the following
            // siblings.
            if (!empty)
            {
                // Reading stops at the first end element whose depth is not greater than this
                // starting depth.
                int depth = r.Depth;
                while (r.Read())
                {
                    XmlNodeType nt = r.NodeType;
                    if (nt == XmlNodeType.Element)
                    {
                        ElementState state = ElementState.Normal;
                        string rName = r.Name;
                        string rAttr = r.GetAttribute("Name");
                        // An unnamed child named after a state sets that state's brush or text.
                        // The object is attached before the reader fills it, so it is filled in
                        // place.
                        if (string.IsNullOrEmpty(rAttr))   // read state
                        {
                            for (; state <= ElementState.Focused; state++)
                            {
                                if (rName == bkgndNames[(int)state])
                                {
                                    UIBrush newb = new UIBrush();
                                    a.SetBackground(state, newb);
                                    reader.Read(newb);
                                    break;
                                }
                                else if (rName == txtNames[(int)state])
                                {
                                    UIText newt = new UIText();
                                    a.SetText(state, newt);
                                    reader.Read(newt);
                                    break;
                                }
                            }
                        }
                        else if (rName == "Brush")  // read independent well-known property
                        {
                            // A named Brush, Text or Element child is appended as a new entry, so
                            // a repeated name adds a duplicate rather than replacing.
                            UIBrushStyle b = AddBrushStyle(rAttr);
                            reader.Read((UIBrush)b.Brush);
                        }
                        else if (rName == "Text")
                        {
                            UITextStyle t = AddTextStyle(rAttr);
                            reader.Read(t.Text);
                        }
                        else if (rName == "Element")
                        {
                            UIStyle e = AddElementStyle(rAttr);
                            e.Load(reader);
                        }
                        else if (rName == "Style")
                        {
                            reader.ReadStyleValue(this);
                        }
                    }
                    else if (nt == XmlNodeType.EndElement && r.Depth <= depth)
                    {
                        return;
                    }
                }
            }
        }


        /// <summary>
        /// Writes an "Element" named by the caller, and nothing when IsModified is false. Scalar
        /// fields become attributes and only differ-from-default values are written. State brushes
        /// and texts become child elements under their state names, and unknown entries follow.
        /// </summary>
        internal override void Save(ThemeWriter writer, string name)
        {
            if (!IsModified)
                return;

            XmlWriter xml = writer.Xml;
            // Decoding pending entries first marks them known, so they are written as appearance
            // data and skipped in the entry loop below.
            m_baseAppearance = UIBaseAppearance;

            xml.WriteStartElement("Element");
            xml.WriteAttributeString("Name", name);

            if (m_padding != Thickness.Empty)
            {
                Thickness padding = m_padding;
                // Converts back to 96 DPI; at 192 DPI a padding of 20 is written as 10.
                padding.Scale(96f / GraphicsEx.CurrentDpi.Height, 96f / GraphicsEx.CurrentDpi.Width);
                xml.WriteAttributeString("Padding", padding.ToShortString());
            }
            if (Size.Width > 0)
            {
                xml.WriteAttributeString("DefaultWidth", Size.Width.ToString());
            }
            if (Size.Height > 0)
            {
                xml.WriteAttributeString("DefaultHeight", Size.Height.ToString());
            }
            if (m_textAlignment != Alignment.TopLeft)
            {
                xml.WriteAttributeString("TextAlignment", m_textAlignment.ToString());
            }
            if (m_roundedCornerStyles != RoundedCornerStyles.All)
            {
                xml.WriteAttributeString("RoundedCornerStyles", m_roundedCornerStyles.ToString());
            }
            if (m_roundedCornerRadius > 0)
            {
                writer.WriteScalable("RoundedCornerRadius", m_roundedCornerRadius);
            }

            for (ElementState state = ElementState.Normal; state <= ElementState.Focused; state++)
            {
                UIBrush b = m_baseAppearance.GetBackground(state);
                if (b != null)
                {
                    writer.Write(b, bkgndNames[(int)state], null);
                }
                UIText t = m_baseAppearance.GetText(state);
                if (t != null)
                {
                    writer.Write(t, txtNames[(int)state], null);
                }
            }

            unchecked
            {
                int len = m_styleValues.Count;
                for (int i = 0; i < len; i++)
                {
                    StyleValue sv = m_styleValues[i];
                    // Known entries are already written as attributes or state elements; skipping
                    // them avoids writing them twice.
                    if (sv == null || sv.KnownProperty)
                        continue;

                    if (sv.Value is UIBaseStyle)
                    {
                        // An exception from a nested save is swallowed after writing one end
                        // element, and saving continues with the next entry.
                        try
                        {
                            ((UIBaseStyle)sv.Value).Save(writer, sv.Name);
                        }
                        catch (Exception)
                        {
                            xml.WriteEndElement();
                        }
                    }
                    else
                    {
                        writer.Write(sv);
                    }
                }
            }
            xml.WriteEndElement();
        }

        #endregion


        
        /// <summary>
        /// Shared by all styles and keyed by component type; filled on first use per type and never
        /// cleared.
        /// </summary>
        private static Dictionary<Type, PropertyDescriptorCollection> m_typeProperties = new Dictionary<Type, PropertyDescriptorCollection>();

        /// <summary>
        /// Resolves the styled property by name from the theme on first use, falling back to
        /// UITheme.DefaultStyledProperty, and caches it on the entry for every later component.
        /// Descriptors are looked up, case-sensitively, only when that property asks for one.
        /// </summary>
        private void SetProperty(object component, StyleValue styleValue, ref PropertyDescriptorCollection pdc)
        {
            // assign property if not done yet

            if (styleValue.Property == null)
            {
                styleValue.Property = m_theme.StyledProperties[styleValue.Name] as UIStyledProperty;
                if(styleValue.Property == null)
                    styleValue.Property = UITheme.DefaultStyledProperty;
            }

            PropertyDescriptor pd = null;
            if (styleValue.Property.RequirePropertyDescriptor)
            {
                if(pdc == null)
                {
                    Type t = component.GetType();
                    m_typeProperties.TryGetValue(t, out pdc);
                    if (pdc == null)
                    {
                        pdc = TypeDescriptor.GetProperties(component);
                        m_typeProperties.Add(t, pdc);
                    }
                }
                pd = pdc.Find(styleValue.Name, false);
            }

            // assign property value depending on its value type

            object o = styleValue.Value;
            // A nested style goes to the property's own set handler if it has one. Otherwise it is
            // applied to the property's current value, or to each item when that value is
            // enumerable. Each call starts with a fresh descriptor collection.
            if (o is UIStyle)
            {
                if(styleValue.Property.HasSetHandler)
                    styleValue.Property.SetValue(component, o, pd);
                else
                {
                    UIStyle nestedStyle = (UIStyle)o;
                    object ob = styleValue.Property.GetValue(component, pd);

                    // special care necessary for ElementCollection
                    if (ob is System.Collections.IEnumerable)
                    {
                        System.Collections.IEnumerable ec = (System.Collections.IEnumerable)ob;
                        foreach (object onestedEl in ec)
                        {
                            nestedStyle.ApplyStyle(onestedEl);
                        }
                    }
                    else
                    {
                        nestedStyle.ApplyStyle(ob);
                    }
                }
            }
            else if (o is UITheme)
            {
                // A nested theme is applied to the property's current value, or to each item of an
                // enumerable value.
                UITheme theme = (UITheme)o;
                object ob = styleValue.Property.GetValue(component, pd);

                // special care necessary for ElementCollection
                if (ob is System.Collections.IEnumerable)
                {
                    System.Collections.IEnumerable ec = (System.Collections.IEnumerable)ob;
                    foreach (object oel in ec)
                    {
                        theme.ApplyStyle(oel);
                    }
                }
                else
                {
                    theme.ApplyStyle(ob);
                }
            }
            else if (o is UIBrushStyle)
            {
                // Brush and text styles are unwrapped so the component receives the brush or text
                // object itself.
                styleValue.Property.SetValue(component, ((UIBrushStyle)o).Brush, pd);
            }
            else if (o is UITextStyle)
            {
                styleValue.Property.SetValue(component, ((UITextStyle)o).Text, pd);
            }
            else
            {
                styleValue.Property.SetValue(component, o, pd);
            }
        }
    }
}
