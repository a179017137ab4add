using System;
using System.Drawing;
using System.Windows.Forms.Design;
using System.Windows.Forms.Design.Behavior;
using System.ComponentModel.Design;
using System.Security.Policy;
using System.ComponentModel;

namespace Renvaren.UIElements.Design
{
	/// <summary>
	/// Provides design-time support for the <see cref="UIScrollView"/> class.
	/// </summary>
	public class UIScrollViewDesigner : UIControlDesigner
	{
		private Behavior.ScrollbarBehavior m_scrollbarBehavior;
		private Behavior.ScrollbarGlyph m_vScrollbarGlyph = null;
		private Behavior.ScrollbarGlyph m_hScrollbarGlyph = null;
		private DesignerVerbCollection m_verbs;

		/// <summary>
		/// Initializes a new instance of the <see cref="UIScrollViewDesigner"/> class.
		/// </summary>
		public UIScrollViewDesigner()
		{
		}

		/// <summary>
		/// Disposes of the resources (other than memory), held using this instance of <see cref="UIScrollViewDesigner"/>.
		/// </summary>
		/// <param name="disposing">True if called through Dispose(), false if called through finalization.</param>
		protected override void Dispose(bool disposing)
		{
			// The glyphs are only disposed on an explicit Dispose; in both cases the references
			// are dropped so the properties could create new ones.
			if (disposing)
			{
				if (m_hScrollbarGlyph != null)
					m_hScrollbarGlyph.Dispose();
				if (m_vScrollbarGlyph != null)
					m_vScrollbarGlyph.Dispose();
			}
			m_hScrollbarGlyph = null;
			m_vScrollbarGlyph = null;
			base.Dispose(disposing);
		}


		/// <summary>
		///  Gets the glyphs for the control, including the scrollbar glyphs.
		///</summary>
		///<param name="selectionType">Retrieves the glyphs for a certain selection type. For more information, see <see cref="GlyphSelectionType"/>. </param>
		///<returns>A <see cref="GlyphCollection"/> containing the <see cref="Glyph"/> objects for the control. </returns>
		public override GlyphCollection GetGlyphs(GlyphSelectionType selectionType)
		{
			GlyphCollection glyphs = base.GetGlyphs(selectionType);

			if (selectionType == GlyphSelectionType.SelectedPrimary)
			{
				// adorner window location
				Rectangle awLoc = BehaviorService.ControlRectInAdornerWindow(ElementContainer);
				
				// control location and size (+ awloc)
				Rectangle rect = BoundsInContainer;
				rect.Offset(awLoc.Location);
				
				// document and view size
				Size docSize = DocumentSize;
				Size viewSize = ContentSize;
				
				Point scrollPos = ScrollPosition;
				// A scrollbar appears only when the document is larger than the view along that
				// axis, and only for the primary selection.
				if (docSize.Height - viewSize.Height > 0 && VScrollbarGlyph != null)
				{
					VScrollbarGlyph.SetBounds(rect);
					VScrollbarGlyph.Minimum = 0;
					// LargeChange is added because the highest reachable value is Maximum -
					// LargeChange + 1, e.g. document 500, view 200, LargeChange 50 gives Maximum
					// 350, so values 0 to 301 can be reached.
					VScrollbarGlyph.Maximum = docSize.Height - viewSize.Height + VScrollbarGlyph.LargeChange;
					// Range is set before the value so the current position is applied against the
					// new bounds.
					VScrollbarGlyph.SetValue(scrollPos.Y);

					// Inserted at index 0 so the scrollbars are hit-tested before the base glyphs.
					glyphs.Insert(0, VScrollbarGlyph);
				}
				if (docSize.Width - viewSize.Width > 0 && HScrollbarGlyph != null)
				{
					HScrollbarGlyph.SetBounds(rect);
					HScrollbarGlyph.Minimum = 0;
					HScrollbarGlyph.Maximum = docSize.Width - viewSize.Width + HScrollbarGlyph.LargeChange;
					HScrollbarGlyph.SetValue(scrollPos.X);

					glyphs.Insert(0, HScrollbarGlyph);
				}
			}
			return glyphs;
		}

		private void ScrollBarValueChanged(object sender, EventArgs e)
		{
			// Both glyph values are read here, which creates the other glyph through its property
			// if it does not exist yet, with its default value.
			ReflectionHelper.InvokeMethod(Component, "SetScrollPosition", 
				new Type[] { typeof(Point), typeof(int) },
				new object[] { new Point(HScrollbarGlyph.Value, VScrollbarGlyph.Value), 0 });
		}

		/// <summary>
		/// Gets the scrollbar behavior, which is used for the drag/click handling on the scrollbars of this container.
		/// </summary>
		/// <value>The scrollbar behavior.</value>
		protected Behavior.ScrollbarBehavior ScrollbarBehavior
		{
			get
			{
				if (m_scrollbarBehavior == null)
					m_scrollbarBehavior = new Behavior.ScrollbarBehavior(Component.Site);
				return m_scrollbarBehavior;
			}
		}

		/// <summary>
		/// Gets the horizontal scrollbar glyph.
		/// </summary>
		/// <value>The horizontal scrollbar glyph.</value>
		protected Behavior.ScrollbarGlyph HScrollbarGlyph
		{
			get
			{
				if (m_hScrollbarGlyph == null)
				{
					m_hScrollbarGlyph = new Behavior.ScrollbarGlyph(Behavior.ScrollbarGlyphType.Horizontal,
						ScrollbarBehavior);
					m_hScrollbarGlyph.ValueChanged += new EventHandler(ScrollBarValueChanged);
				}
				return m_hScrollbarGlyph;
			}
		}

		/// <summary>
		/// Gets the vertical scrollbar glyph.
		/// </summary>
		/// <value>The vertical scrollbar glyph.</value>
		protected Behavior.ScrollbarGlyph VScrollbarGlyph
		{
			get
			{
				if (m_vScrollbarGlyph == null)
				{
					m_vScrollbarGlyph = new Behavior.ScrollbarGlyph(Behavior.ScrollbarGlyphType.Vertical,
						ScrollbarBehavior);
					m_vScrollbarGlyph.ValueChanged += new EventHandler(ScrollBarValueChanged);
				}
				return m_vScrollbarGlyph;
			}
		}

		/// <summary>
		/// Gets the scroll position.
		/// </summary>
		/// <value>The scroll position.</value>
		public Point ScrollPosition
		{
			get
			{
				PropertyDescriptor scrollPositionPD = TypeDescriptor.GetProperties(Component)["ScrollPosition"];
				if (scrollPositionPD != null)
					return (Point)scrollPositionPD.GetValue(Component);
				// A component without a ScrollPosition property is treated as unscrolled.
				return Point.Empty;
			}
		}

		/// <summary>
		/// Gets the size of the document which is scrolled by this container.
		/// </summary>
		/// <value>The size of the document.</value>
		public Size DocumentSize
		{
			get
			{
				PropertyDescriptor documentSizePD = TypeDescriptor.GetProperties(Component)["DocumentSize"];

				if (documentSizePD != null)
					return (Size)documentSizePD.GetValue(Component);
				// Without a DocumentSize property the document is empty, so no scrollbar is shown.
				return Size.Empty;
			}
		}

		///<summary>
		///Returns the design-time verbs supported by the component. 
		///</summary> 
		///<value> A collection of <see cref="DesignerVerb"/> objects that are available for this control. </value>
		public override DesignerVerbCollection Verbs
		{
			get
			{
				if (m_verbs == null)
				{
					// avoid crash for main scrollview
					if (DesignerHost == null || Component != DesignerHost.RootComponent)
					{
						m_verbs = new DesignerVerbCollection(
							new DesignerVerb[] { 
								new DesignerVerb("Fit in parent container", new EventHandler(OnFitInParent)),
							} );
					}
				}
				// The collection is built once; later changes to the root component are not
				// reflected.
				return m_verbs;
			}
		}

		/// <summary>
		/// Command which fits scroll view in parent container.
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		protected virtual void OnFitInParent(object sender, EventArgs e)
		{
			PropertyDescriptor layoutPD = TypeDescriptor.GetProperties(Component)["Layout"];
			if (layoutPD != null)
				layoutPD.SetValue(Component, new ElementLayout(ElementPos.Parent));

			// resize selection;
			BehaviorService.SyncSelection();
		}

	}
}
