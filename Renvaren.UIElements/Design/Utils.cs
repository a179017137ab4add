/*
 * Design-time helpers for a Windows Forms designer that hosts UIElement components. They cover
 * stored settings, clipboard paste, grid and snap-line options, and adornment painting. Settings
 * are read from the current-user hive and then the local-machine hive under one fixed application
 * key, and writes go only to the current-user hive. Painting shares one set of static brushes and
 * pens, sized by the public layout constants, and the bounds helpers produce the rectangles those
 * painters fill. Designer infrastructure types that the framework does not expose publicly are
 * built by reflection, and each one takes the one built before it as an argument: the frame, then
 * the behavior service, then the selection manager.
 */
using System;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.ComponentModel.Design.Serialization;
using System.Collections;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.IO;
using System.Reflection;
using System.Runtime.Serialization.Formatters.Binary;
using System.Windows.Forms;
using System.Windows.Forms.Design;
using System.Windows.Forms.Design.Behavior;

using Microsoft.Win32;

using Renvaren.UIElements.Design.Behavior;

namespace Renvaren.UIElements.Design
{
	/// <summary>
	/// Stateless apart from the lazily cached drag size and the shared drawing objects, which are
	/// created once when the type is initialized and then reused by every paint call.
	/// </summary>
	public static class Utils
    {
		#region Declarations & Fields
        /// <summary>
        /// These are mutable public fields, but the derived values below are computed once during
        /// type initialization, in textual order. Changing HANDLESIZE or HANDLEOVERLAP later does
        /// not update SELECTIONBORDEROFFSET.
        /// </summary>
        public static int SELECTIONBORDERSIZE = 1;
		public static int SELECTIONBORDERHITAREA = 3;
        public static int HANDLESIZE = 7;
        public static int HANDLEOVERLAP = 2;
        public static int HANDLEALIGNMENTOFFSET = 1;
        /// <summary>
        /// With the defaults this is ((7 - 1) / 2) - 2 = 1. The selection border therefore sits one
        /// pixel further out than its raw strip.
        /// </summary>
        public static int SELECTIONBORDEROFFSET = ((Utils.HANDLESIZE - Utils.SELECTIONBORDERSIZE) / 2) - Utils.HANDLEOVERLAP;
        public static int HANDLEARROWSIZE = 2;

		public static int LOCKHANDLEOVERLAP = 2;
		public static int LOCKHANDLEWIDTH = 7;
		public static int LOCKHANDLEHEIGHT = 9;
		public static int LOCKHANDLESIZE_UPPER = 5;
		public static int LOCKHANDLEHEIGHT_LOWER = 6;
		public static int LOCKHANDLEWIDTH_LOWER = 7;
		/// <summary>
		/// With the defaults, (7 - 5) / 2 = 1, which centres the 5-pixel upper part of the lock
		/// glyph over its 7-pixel lower body.
		/// </summary>
		public static int LOCKHANDLEUPPER_OFFSET = (LOCKHANDLEWIDTH_LOWER - LOCKHANDLESIZE_UPPER) / 2;
		/// <summary>
		/// With the defaults, 9 - 6 = 3, so the lower body of the lock glyph starts 3 pixels below
		/// the top of its bounds.
		/// </summary>
		public static int LOCKHANDLELOWER_OFFSET = LOCKHANDLEHEIGHT - LOCKHANDLEHEIGHT_LOWER;
		public static int CONTAINERGRABHANDLESIZE = 15;

        /// <summary>
        /// A 50% hatch over a transparent background, so the selection border looks dotted and the
        /// control under it stays partly visible.
        /// </summary>
        private static Brush m_selectionBorderBrush = new HatchBrush(HatchStyle.Percent50, SystemColors.ControlDarkDark, Color.Transparent);
		/// <summary>
		/// The Primary and non-Primary brush and pen pairs swap window and text colours. The
		/// primary selection is drawn light-filled with a dark outline, and the others are drawn
		/// dark-filled with a light outline.
		/// </summary>
		private static Brush m_grabHandleFillBrushPrimary = new SolidBrush(SystemColors.Window);
		private static Brush m_grabHandleFillBrush = new SolidBrush(SystemColors.ControlText);
		private static Pen m_grabHandlePenPrimary = new Pen(SystemColors.ControlText);
		private static Pen m_grabHandlePen = new Pen(SystemColors.Window);
		/// <summary>
		/// The outer pens are 5 wide and the inner pens 3 wide, and both end in an arrow anchor.
		/// Drawing inner over outer gives an arrow with a contrasting 1-pixel rim.
		/// </summary>
		private static Pen m_alignmentOutterPenPrimary = new Pen(SystemColors.ControlText, 5f) { StartCap = LineCap.Triangle, EndCap = LineCap.ArrowAnchor };
		private static Pen m_alignmentOutterPen = new Pen(SystemColors.Window, 5f) { StartCap = LineCap.Triangle, EndCap = LineCap.ArrowAnchor };
		private static Pen m_alignmentInnerPenPrimary = new Pen(SystemColors.Window, 3f) { StartCap = LineCap.Triangle, EndCap = LineCap.ArrowAnchor };
		private static Pen m_alignmentInnerPen = new Pen(SystemColors.ControlText, 3f) { StartCap = LineCap.Triangle, EndCap = LineCap.ArrowAnchor };

		/// <summary>
		/// Light and dark variants of the same hatch let DrawFrame keep the frame visible on both
		/// dark and light backgrounds.
		/// </summary>
		private static Brush m_frameDashLightBrush = new HatchBrush(HatchStyle.Percent50, SystemColors.ControlLight, Color.Transparent);
		private static Brush m_frameDashDarkBrush = new HatchBrush(HatchStyle.Percent50, SystemColors.ControlDarkDark, Color.Transparent);

		private static readonly String MFTRegName = "Software\\Renvaren\\Renvaren MobileForms Toolkit - Windows Mobile";
		#endregion


		/// <summary>
		/// Checks the current-user hive first, so a per-user value overrides a machine-wide one.
		/// The default is returned only when neither hive has the value. An empty or null
		/// subkeyName reads the application key itself.
		/// </summary>
		public static Object GetRegistrySetting(String subkeyName, String name, Object defaultValue)
		{
			Object val = GetRegistryValue(Registry.CurrentUser, subkeyName, name);
			if (val == null)
				val = GetRegistryValue(Registry.LocalMachine, subkeyName, name);
			if (val == null)
				return defaultValue;
			return val;
		}
		/// <summary>
		/// Opens the key for writing, or creates it if it is missing. The write goes only to the
		/// current-user hive, which is the hive GetRegistrySetting checks first. Path.Combine joins
		/// the names with a backslash, which forms a nested registry path.
		/// </summary>
		public static void SetRegistrySetting(String subkeyName, String name, Object value, RegistryValueKind kind)
		{
			RegistryKey setKey = Registry.CurrentUser.OpenSubKey(string.IsNullOrEmpty(subkeyName) ? MFTRegName : Path.Combine(MFTRegName, subkeyName), RegistryKeyPermissionCheck.ReadWriteSubTree);
			if (setKey == null)
				setKey = Registry.CurrentUser.CreateSubKey(string.IsNullOrEmpty(subkeyName) ? MFTRegName : Path.Combine(MFTRegName, subkeyName), RegistryKeyPermissionCheck.ReadWriteSubTree);
			// CreateSubKey can still return null, and in that case nothing is written and no error
			// is raised.
			if (setKey != null)
			{
				setKey.SetValue(name, value, kind);
				setKey.Close();
			}
		}
		/// <summary>
		/// Returns null both when the key is missing and when the value is missing. Callers cannot
		/// tell these two cases apart.
		/// </summary>
		private static Object GetRegistryValue(RegistryKey rootKey, String subkeyName, String name)
		{
			Object val = null;
			RegistryKey key = rootKey.OpenSubKey(string.IsNullOrEmpty(subkeyName) ? MFTRegName : Path.Combine(MFTRegName, subkeyName));
			if (key != null)
			{
				val = key.GetValue(name);
				key.Close();
			}
			return val;
		}

		/// <summary>
		/// Rebuilds pasted designer components from clipboard data. It prefers the V2 designer
		/// format and falls back to the older one. The payload, as a byte array or a stream, is
		/// rewound and binary-deserialized into a SerializationStore, then turned into components
		/// by the host's ComponentSerializationService inside a fresh PasteContainer. It returns
		/// null when there is no payload, no service, no store, or when component deserialization
		/// throws.
		/// </summary>
		internal static System.Collections.ICollection GetComponents(IServiceProvider serviceProvider, IDataObject dataObj)
        {
            ICollection components = null;
            object obj = dataObj.GetData("CF_DESIGNERCOMPONENTS_V2");
            if (obj == null)
            {
                obj = dataObj.GetData("CF_DESIGNERCOMPONENTS");
            }
            // A byte array is wrapped in a stream so both payload forms go through the same path
            // below.
            if (obj is byte[])
            {
                obj = new MemoryStream((byte[])obj);
            }
            Stream stream = obj as Stream;
            if (stream != null)
            {
                ComponentSerializationService service = serviceProvider.GetService(typeof(ComponentSerializationService)) as ComponentSerializationService;
                if (service == null)
                {
                    return components;
                }
                PasteContainer container = new PasteContainer();
                BinaryFormatter formatter = new BinaryFormatter();
                // The stream may already have been read, so it is rewound before deserializing.
                stream.Seek(0L, SeekOrigin.Begin);
                SerializationStore serializationStore = formatter.Deserialize(stream) as SerializationStore;
                if (serializationStore == null)
                {
                    return components;
                }
                // Any failure here is swallowed, and components stays null.
                try
                {
                    components = service.Deserialize(serializationStore, container);
                }
                catch (Exception)
                {
                }
            }
            return components;
        }
        /// <summary>
        /// Keeps a pasted element's Text in step with a rename. elementNames[index] holds the name
        /// before pasting. If the component now has a different Name but its Text still equals the
        /// old name, the new name is copied into Text. For example, "label1" pasted as "label2"
        /// with Text "label1" becomes Text "label2". A Text that was edited to something else is
        /// left alone.
        /// </summary>
        internal static void UpdatePasteElementText(IComponent c, string[] elementNames, int index)
        {
            // A null array or an index past its end means there is no original name to compare
            // against, so nothing changes.
            if (elementNames != null && index < elementNames.Length)
            {
                PropertyDescriptorCollection props = TypeDescriptor.GetProperties(c);
                if (props != null)
                {
                    PropertyDescriptor propName = props["Name"];
                    if (propName != null && propName.PropertyType == typeof(string))
                    {
                        string name = Convert.ToString(propName.GetValue(c));
                        if (elementNames[index] != name)
                        {
                            PropertyDescriptor propText = props["Text"];
                            if (propText != null && propText.PropertyType == typeof(string))
                            {
                                string text = Convert.ToString(propText.GetValue(c));
                                if (elementNames[index] == text)
                                {
                                    propText.SetValue(c, name);
                                }
                            }
                        }
                    }
                }
            }
        }
        /// <summary>
        /// Reads the GridSize property of the root component when the root is a Control. If there
        /// is no service provider, no host, no such property, or the size is 0 by 0, it falls back
        /// to an 8 by 8 grid.
        /// </summary>
        internal static Size GetGridSize(IServiceProvider serviceProvider)
        {
            Size gridSize = Size.Empty;
            if (serviceProvider != null)
            {
                IDesignerHost host = serviceProvider.GetService(typeof(IDesignerHost)) as IDesignerHost;
                if (host != null)
                {
                    IComponent root = host.RootComponent;
                    if (root != null && root is Control)
                    {
                        PropertyDescriptor prop = TypeDescriptor.GetProperties(root)["GridSize"];
                        if (prop != null)
                        {
                            gridSize = (Size)prop.GetValue(root);
                        }
                    }
                }
            }
            if (gridSize.IsEmpty)
            {
                gridSize.Width = 8;
                gridSize.Height = 8;
            }
            return gridSize;
        }
        /// <summary>
        /// Snap lines are on by default. They are turned off only when the designer option service
        /// holds a bool false under UseSnapLines. The option is read with a null component because
        /// it is a global setting.
        /// </summary>
        internal static bool UseSnapLines(IServiceProvider provider)
        {
            bool useSnap = true;
            object value = null;
            DesignerOptionService service = provider.GetService(typeof(DesignerOptionService)) as DesignerOptionService;
            if (service != null)
            {
                PropertyDescriptor prop = service.Options.Properties["UseSnapLines"];
                if (prop != null)
                {
                    value = prop.GetValue(null);
                }
            }
            // The is check also rejects null, so a missing or non-bool option keeps the default of
            // true.
            if (value != null && value is bool)
            {
                useSnap = (bool)value;
            }
            return useSnap;
        }

        /// <summary>
        /// Lets a component paint its own design-time appearance. Reflection looks for an instance
        /// method named DrawElement that takes a PaintEventArgs-compatible argument and a Point.
        /// The method is invoked with the element's location in its container, and only the first
        /// match is used. If no method matches, nothing is drawn.
        /// </summary>
        internal static void DrawElement(UIElementDesigner designer, System.Windows.Forms.PaintEventArgs e, System.Drawing.Rectangle contentRectangle)
        {
            if (designer == null || designer.Component == null)
                return;

            MethodInfo[] methods = designer.Component.GetType().GetMethods(BindingFlags.NonPublic | BindingFlags.Public | BindingFlags.Instance);
            foreach (MethodInfo mi in methods)
            {
                if (mi.Name != nameof(DrawElement))
                    continue;
                ParameterInfo[] pis = mi.GetParameters();
                if (pis.Length == 2 && typeof(PaintEventArgs).IsAssignableFrom(pis[0].ParameterType) && pis[1].ParameterType == typeof(Point))
                {
                    Rectangle bounds = designer.BoundsInContainer;
                    Point p = bounds.Location;
                    mi.Invoke(designer.Component, new object[] { e, p });
                    break;
                }
            }
        }

		/// <summary>
		/// Uses the default border size of 1 and offset of 1, so the border is drawn just outside
		/// the element and separated from it.
		/// </summary>
		static public System.Drawing.Rectangle GetBoundsForSelectionType(System.Drawing.Rectangle originalBounds, SelectionBorderGlyphType type)
        {
			return GetBoundsForSelectionType(originalBounds, type, SELECTIONBORDERSIZE, SELECTIONBORDEROFFSET);
        }

		/// <summary>
		/// Returns a strip of borderSize thickness lying just outside one edge of originalBounds.
		/// It is lengthened by borderSize at each end so that the four strips meet at the corners.
		/// For bounds (10,10,20,20) and size 1, Top gives (9,9,22,1) and Right gives (30,9,1,22).
		/// Body returns the bounds unchanged, and any other type returns an empty rectangle.
		/// </summary>
		static public System.Drawing.Rectangle GetBoundsForSelectionType(System.Drawing.Rectangle originalBounds, SelectionBorderGlyphType type, int borderSize)
		{
			Rectangle rectangle = Rectangle.Empty;
			switch (type)
			{
				case SelectionBorderGlyphType.Top:
					return new Rectangle(originalBounds.Left - borderSize, originalBounds.Top - borderSize, originalBounds.Width + 2 * borderSize, borderSize);
				case SelectionBorderGlyphType.Bottom:
					return new Rectangle(originalBounds.Left - borderSize, originalBounds.Bottom, originalBounds.Width + 2 * borderSize, borderSize);
				case SelectionBorderGlyphType.Left:
					return new Rectangle(originalBounds.Left - borderSize, originalBounds.Top - borderSize, borderSize, originalBounds.Height + 2 * borderSize);
				case SelectionBorderGlyphType.Right:
					return new Rectangle(originalBounds.Right, originalBounds.Top - borderSize, borderSize, originalBounds.Height + 2 * borderSize);
				case SelectionBorderGlyphType.Body:
					return originalBounds;
				default:
					return rectangle;
			}
		}

		/// <summary>
		/// Moves the edge strip outward by offset and lengthens it by 2 * offset so the corners
		/// still meet. Continuing the example above, Top with offset 1 becomes (8,8,24,1). With
		/// offset 0 the strip is returned as computed, and types that are not listed fall through
		/// to that same strip.
		/// </summary>
		static public System.Drawing.Rectangle GetBoundsForSelectionType(System.Drawing.Rectangle originalBounds, SelectionBorderGlyphType type, int bordersize, int offset)
        {
            Rectangle rectangle = GetBoundsForSelectionType(originalBounds, type, bordersize);
            if (offset != 0)
            {
                switch (type)
                {
                    case SelectionBorderGlyphType.Top:
                        rectangle.Offset(-offset, -offset);
                        rectangle.Width += 2 * offset;
                        return rectangle;
                    case SelectionBorderGlyphType.Bottom:
                        rectangle.Offset(-offset, offset);
                        rectangle.Width += 2 * offset;
                        return rectangle;
                    case SelectionBorderGlyphType.Left:
                        rectangle.Offset(-offset, -offset);
                        rectangle.Height += 2 * offset;
                        return rectangle;
                    case SelectionBorderGlyphType.Right:
                        rectangle.Offset(offset, -offset);
                        rectangle.Height += 2 * offset;
                        return rectangle;
                    case SelectionBorderGlyphType.Body:
                        return originalBounds;
                }
            }
            return rectangle;
        }

        static public void DrawSelectionBorder(Graphics graphics, Rectangle bounds)
        {
            graphics.FillRectangle(m_selectionBorderBrush, bounds);
        }
        /// <summary>
        /// Draws a padlock. The shackle is a 5 by 5 path with only its top two corners rounded
        /// (mask 3), centred horizontally. The body is a filled rectangle that starts
        /// LOCKHANDLELOWER_OFFSET below the top. Both outlines always use the primary pen, and only
        /// the body fill depends on isPrimary.
        /// </summary>
        static public void DrawLockedHandle(Graphics graphics, Rectangle bounds, bool isPrimary)
		{
			GraphicsPath uppergp = CreateRoundedPath(bounds.Left + Utils.LOCKHANDLEUPPER_OFFSET, bounds.Top, LOCKHANDLESIZE_UPPER, LOCKHANDLESIZE_UPPER, 2, 3);
			graphics.DrawPath(m_grabHandlePenPrimary, uppergp);
			graphics.FillRectangle(isPrimary ? m_grabHandleFillBrushPrimary : m_grabHandleFillBrush, bounds.Left, bounds.Top + LOCKHANDLELOWER_OFFSET, bounds.Width, bounds.Height - LOCKHANDLELOWER_OFFSET);
			graphics.DrawRectangle(m_grabHandlePenPrimary, bounds.Left, bounds.Top + LOCKHANDLELOWER_OFFSET, bounds.Width, bounds.Height - LOCKHANDLELOWER_OFFSET);
		}
		/// <summary>
		/// Mask 15 sets all four corner bits, so every corner is rounded with radius 2.
		/// </summary>
		static public void DrawGrabHandle(Graphics graphics, Rectangle bounds, bool isPrimary)
		{
			GraphicsPath gp = CreateRoundedPath(bounds.Left, bounds.Top, bounds.Width, bounds.Height, 2, 15);
			graphics.FillPath(isPrimary ? m_grabHandleFillBrushPrimary : m_grabHandleFillBrush, gp);
			graphics.DrawPath(isPrimary ? m_grabHandlePenPrimary : m_grabHandlePen, gp);
		}
		/// <summary>
		/// When the alignment is not set, this draws a small circle. When it is set, it draws a
		/// short arrow pointing toward the sizeable edge.
		/// </summary>
		static public void DrawArrowHandle(Graphics graphics, Rectangle bounds, SelectionRules rules, bool isSet, bool isPrimary)
        {
            if (!isSet)
            {
                // Shrinks the circle by one pixel on each side and then by one more in width and
                // height. This keeps the ellipse outline, which is drawn one pixel wider than its
                // rectangle, inside the original bounds. For example, (0,0,7,7) becomes (1,1,4,4).
                bounds.Inflate(-HANDLEALIGNMENTOFFSET, -HANDLEALIGNMENTOFFSET);
                bounds.Width -= HANDLEALIGNMENTOFFSET;
                bounds.Height -= HANDLEALIGNMENTOFFSET;
                graphics.FillEllipse(isPrimary ? m_grabHandleFillBrushPrimary : m_grabHandleFillBrush, bounds);
                graphics.DrawEllipse(isPrimary ? m_grabHandlePenPrimary : m_grabHandlePen, bounds);
                return;
            }
            Point p1 = Point.Empty, p2 = Point.Empty, p3 = Point.Empty, p4 = Point.Empty;
            // p1 to p2 is the thick outer stroke and p3 to p4 the thinner inner stroke, both on
            // the handle's centre line. They run from the edge opposite the named side toward it,
            // so the arrow anchor points at the side being sized. The inner stroke stops short of
            // the outer one at both ends so the rim shows all around.
            switch (rules)
            {
                case SelectionRules.TopSizeable:
                    p1.X = bounds.Left + (bounds.Width / 2);
                    p1.Y = bounds.Bottom;

                    p2.X = p1.X;
                    p2.Y = bounds.Top - 1;

                    p3.X = p1.X;
                    p3.Y = bounds.Bottom - 1;

                    p4.X = p3.X;
                    p4.Y = bounds.Top + 1;

                    break;
                case SelectionRules.BottomSizeable:
                    p1.X = bounds.Left + (bounds.Width / 2);
                    p1.Y = bounds.Top;

                    p2.X = p1.X;
                    p2.Y = bounds.Bottom;

                    p3.X = p1.X;
                    p3.Y = bounds.Top + 1;

                    p4.X = p3.X;
                    p4.Y = bounds.Bottom - 2;
                    break;
                case SelectionRules.LeftSizeable:
                    p1.X = bounds.Right;
                    p1.Y = bounds.Top + (bounds.Height / 2);

                    p2.X = bounds.Left;
                    p2.Y = p1.Y;

                    p3.X = bounds.Right - 1;
                    p3.Y = p1.Y;

                    p4.X = bounds.Left + 2;
                    p4.Y = p3.Y;

                    break;
                case SelectionRules.RightSizeable:
                    p1.X = bounds.Left;
                    p1.Y = bounds.Top + (bounds.Height / 2);

                    p2.X = bounds.Right + 1;
                    p2.Y = p1.Y;

                    p3.X = bounds.Left + 1;
                    p3.Y = p1.Y;

                    p4.X = bounds.Right - 1;
                    p4.Y = p3.Y;
                    break;
                // In this case and for any other rules value, all four points stay Point.Empty, so
                // both lines start and end at the origin.
                case SelectionRules.TopSizeable | SelectionRules.BottomSizeable:
                    break;
            }
            graphics.DrawLine(isPrimary ? m_alignmentOutterPenPrimary : m_alignmentOutterPen, p1, p2);
            graphics.DrawLine(isPrimary ? m_alignmentInnerPenPrimary : m_alignmentInnerPen, p3, p4);
        }

		/// <summary>
		/// Picks the light hatch only for a known background with brightness below 0.5. For
		/// example, Black (0) gets the light hatch and White (1) gets the dark one. Color.Empty
		/// always gets the dark hatch.
		/// </summary>
		static public void DrawFrame(Graphics g, Region region, FrameStyle style, Color backColor)
		{
			Brush brush = m_frameDashDarkBrush;
			if (backColor != Color.Empty && backColor.GetBrightness() < 0.5f)
				brush = m_frameDashLightBrush;
			g.FillRegion(brush, region);
		}

		/// <summary>
		/// Marks the ends of a scrollbar area with two bars, each a 2-pixel dark outline around a
		/// 1-pixel light line. For Vertical the bars lie across the top and bottom. For Horizontal
		/// they lie down the left and right. Each bar is shortened by the hit-area size so it does
		/// not overlap hitBounds.
		/// </summary>
		static public void DrawScrollbarGlyph(Graphics g, Rectangle bounds, Rectangle hitBounds, ScrollbarGlyphType type)
		{
			if (type == ScrollbarGlyphType.Vertical)
			{
				g.DrawRectangle(m_grabHandlePen, new Rectangle(bounds.X + 1, bounds.Y + 1, bounds.Width - hitBounds.Width - 3, 1));
				g.DrawRectangle(m_grabHandlePenPrimary, new Rectangle(bounds.X, bounds.Y, bounds.Width - hitBounds.Width - 1, 2));
				g.DrawRectangle(m_grabHandlePen, new Rectangle(bounds.X + 1, bounds.Bottom - 2, bounds.Width - hitBounds.Width - 3, 1));
				g.DrawRectangle(m_grabHandlePenPrimary, new Rectangle(bounds.X, bounds.Bottom - 3, bounds.Width - hitBounds.Width - 1, 2));
			}
			else if (type == ScrollbarGlyphType.Horizontal)
			{
				g.DrawRectangle(m_grabHandlePen, new Rectangle(bounds.X + 1, bounds.Y + 1, 1, bounds.Height - hitBounds.Height - 3));
				g.DrawRectangle(m_grabHandlePenPrimary, new Rectangle(bounds.X, bounds.Y, 2, bounds.Height - hitBounds.Height - 1));
				g.DrawRectangle(m_grabHandlePen, new Rectangle(bounds.Right - 2, bounds.Y + 1, 1, bounds.Height - hitBounds.Height - 3));
				g.DrawRectangle(m_grabHandlePenPrimary, new Rectangle(bounds.Right - 3, bounds.Y, 2, bounds.Height - hitBounds.Height - 1));
			}
		}

		private static Size m_minDragSize = Size.Empty;
        /// <summary>
        /// The larger of the system drag size and double-click size in each dimension. It is
        /// computed on first use and cached. Size.Empty marks "not yet computed", so a 0 by 0
        /// result would be recomputed on every call.
        /// </summary>
        public static Size MinDragSize
        {
            get
            {
                if (m_minDragSize == Size.Empty)
                {
                    Size minDrag = SystemInformation.DragSize;
                    Size minDbClick = SystemInformation.DoubleClickSize;
                    m_minDragSize.Width = Math.Max(minDrag.Width, minDbClick.Width);
                    m_minDragSize.Height = Math.Max(minDrag.Height, minDbClick.Height);
                }
                return m_minDragSize;
            }
        }


		/// <summary>
		/// Traces the rectangle clockwise from the top-left. The corners value is a bit mask: 1 is
		/// top-left, 2 is top-right, 8 is bottom-right and 4 is bottom-left. A corner whose bit is
		/// clear is drawn as two radius-long segments meeting at the corner point. Because of that,
		/// the straight sides always run between the same radius-inset points, whichever corners
		/// are rounded. For example, corners 3 rounds only the top two.
		/// </summary>
		public static GraphicsPath CreateRoundedPath(int x, int y, int width, int height, int radius, int corners)
		{
			GraphicsPath roundedPath = new GraphicsPath();
			roundedPath.StartFigure();

			// TL corner
			if ((1 & corners) == 1)
				roundedPath.AddArc(x, y, (radius * 2), (radius * 2), 180f, 90f);
			else
			{
				roundedPath.AddLine(x, y + radius, x, y);
				roundedPath.AddLine(x, y, x + radius, y);
			}

			roundedPath.AddLine(x + radius, y, x + width - radius, y);

			// TR corner
			if ((2 & corners) == 2)
				roundedPath.AddArc(x + width - (radius * 2), y, (radius * 2), (radius * 2), 270f, 90f);
			else
			{
				roundedPath.AddLine(x + width - radius, y, x + width, y);
				roundedPath.AddLine(x + width, y, x + width, y + radius);
			}

			roundedPath.AddLine(x + width, y + radius, x + width, y + height - radius);

			// BR corner
			if ((8 & corners) == 8)
				roundedPath.AddArc(x + width - (radius * 2), y + height - (radius * 2), (radius * 2), (radius * 2), 0f, 90f);
			else
			{
				roundedPath.AddLine(x + width, y + height - radius, x + width, y + height);
				roundedPath.AddLine(x + width, y + height, x + width - radius, y + height);
			}

			roundedPath.AddLine(x + width - radius, y + height, x + radius, y + height);

			// BL corner
			if ((4 & corners) == 4)
				roundedPath.AddArc(x, y + height - (radius * 2), (radius * 2), (radius * 2), 90f, 90f);
			else
			{
				roundedPath.AddLine(x + radius, y + height, x, y + height);
				roundedPath.AddLine(x, y + height, x, y + height - radius);
			}

			roundedPath.AddLine(x, y + height - radius, x, y + radius);
			roundedPath.CloseFigure();
			return roundedPath;
		}

        /// <summary>
        /// For a container nested inside a component, returns the container that the owning
        /// component is sited in, one level up. Any other container is returned as is.
        /// </summary>
        public static IContainer CheckForNestedContainer(IContainer container)
        {
            NestedContainer nested = container as NestedContainer;
            if (nested != null)
            {
                return nested.Owner.Site.Container;
            }
            return container;
        }
        public static bool IsNestedSite(IComponent component)
        {
            return (((component != null) && (component.Site is INestedSite)));
        }

        /// <summary>
        /// Identifies exceptions a caller should let propagate rather than catch and ignore.
        /// </summary>
        internal static bool IsCriticalException(Exception ex)
        {
            return ((((((ex is NullReferenceException) || (ex is StackOverflowException)) || ((ex is OutOfMemoryException) || (ex is System.Threading.ThreadAbortException))) || ((ex is ExecutionEngineException) || (ex is IndexOutOfRangeException))) || (ex is AccessViolationException)));
        }
        internal static bool IsUIElementType(object value)
        {
            if (value == null) return false;
            return value is UIElement;
        }

        /// <summary>
        /// The DesignerExtenders, DesignerFrame, SelectionManager and ControlCommandSet types are
        /// found by name in the Windows Forms design assembly and built through their public
        /// constructors. If a type cannot be found, GetType returns null and the following
        /// GetConstructor call throws a NullReferenceException.
        /// </summary>
        internal static object CreateDesignerExtenders(IExtenderProviderService extenderProviderService)
        {
            Type designerExtendersType = typeof(DocumentDesigner).Assembly.GetType("System.Windows.Forms.Design.DesignerExtenders");
            ConstructorInfo designerExtendersConstructor = designerExtendersType.GetConstructor(new Type[] { typeof(IExtenderProviderService) });
            return designerExtendersConstructor.Invoke(new object[] { extenderProviderService });
        }
        internal static Control CreateDesignerFrame(ISite site)
        {
            Type designerFrameType = typeof(DocumentDesigner).Assembly.GetType("System.Windows.Forms.Design.DesignerFrame");
            ConstructorInfo designerFrameConstructor = designerFrameType.GetConstructor(new Type[] { typeof(ISite) });
            return designerFrameConstructor.Invoke(new object[] { site }) as Control;
        }

        /// <summary>
        /// The BehaviorService constructor is not public, so the binding flags include NonPublic.
        /// windowFrame is normally the control returned by CreateDesignerFrame.
        /// </summary>
        internal static BehaviorService CreateBehaviorService(IServiceProvider serviceProvider, Control windowFrame)
        {
            ConstructorInfo BehaviorServiceConstructor = typeof(BehaviorService).GetConstructor(BindingFlags.CreateInstance | BindingFlags.Instance | BindingFlags.Public | BindingFlags.NonPublic, null, new Type[] { typeof(IServiceProvider), typeof(Control) }, null);
            return BehaviorServiceConstructor.Invoke(new object[] { serviceProvider, windowFrame }) as BehaviorService;
        }
        /// <summary>
        /// Needs the BehaviorService created above. The selection manager is returned as
        /// IDisposable so its owner can dispose it.
        /// </summary>
        internal static IDisposable CreateSelectionManager(IServiceProvider serviceProvider, BehaviorService behaviorService)
        {
            Type m_selectionManagerType = typeof(BehaviorService).Assembly.GetType("System.Windows.Forms.Design.Behavior.SelectionManager");
            ConstructorInfo m_selectionManagerConstructor = m_selectionManagerType.GetConstructor(new Type[] { typeof(IServiceProvider), typeof(BehaviorService) });
            return m_selectionManagerConstructor.Invoke(new object[] { serviceProvider, behaviorService }) as IDisposable;
        }

        internal static IDisposable CreateControlCommandSet(ISite site)
        {
            Type controlDesignerCommandSetType = typeof(DocumentDesigner).Assembly.GetType("System.Windows.Forms.Design.ControlCommandSet");
            ConstructorInfo controlDesignerCommandSetConstructor = controlDesignerCommandSetType.GetConstructor(new Type[] { typeof(ISite) });
            return controlDesignerCommandSetConstructor.Invoke(new object[] { site }) as IDisposable;
        }
	}

}
