using System;
using System.ComponentModel;
using System.Drawing;
using System.Runtime.CompilerServices;

using Renvaren.UIElements.Internals;
using Renvaren.Drawing;

namespace Renvaren.UIElements
{
    /// <summary>
    /// UIBrush is the base class which describes how an element's interior (area inside its outline) is painted.
    /// </summary>
    [TypeConverter(typeof(System.ComponentModel.ExpandableObjectConverter))]
    public class UIBrush : IDisposable
    {
        /// <summary>
        /// Image brush part created on first access, so brushes without an image don't allocate
        /// one.
        /// </summary>
        internal UIImageBrush ImageBrush {
            get {
                if (m_imageBrush == null)
                    m_imageBrush = new UIImageBrush();
                return m_imageBrush;
            }
        }

		System.Drawing.Color m_backColor = System.Drawing.Color.Transparent;
        UIBrushEventHandler m_propertyChanged;
        System.Drawing.Color m_borderColor = System.Drawing.SystemColors.WindowFrame;
        Renvaren.Drawing.GradientColor m_gradient;
        UIImageBrush m_imageBrush;
        short m_borderThickness;
        /// <summary>
        /// New brushes treat their image as shared by default.
        /// </summary>
        internal InternalBrushFlags m_internalFlags = InternalBrushFlags.SharedImage;

        /// <summary>
        /// Initializes a new instance of the <see cref="UIBrush"/> class.
        /// </summary>
        public UIBrush() {}
        /// <summary>
        /// Initializes a new instance of the <see cref="UIBrush"/> class.
        /// </summary>
        /// <param name="bkgColor">A <see cref="System.Drawing.Color"/> that represents <see cref="BackColor"/> property of the <see cref="UIBrush"/>.</param>
        public UIBrush(System.Drawing.Color bkgColor) { m_backColor = bkgColor; }
        /// <summary>
        /// Creates a border-only brush; the colours keep their field defaults.
        /// </summary>
        internal UIBrush(short borderThickness) { m_borderThickness = borderThickness; }
        /// <summary>
        /// Initializes a new instance of the <see cref="UIBrush"/> class.
        /// </summary>
        /// <param name="bkgColor">A <see cref="System.Drawing.Color"/> that represents <see cref="BackColor"/> property of the <see cref="UIBrush"/>.</param>
        /// <param name="borderColor">A <see cref="System.Drawing.Color"/> that represents <see cref="BorderColor"/> property of the <see cref="UIBrush"/>.</param>
        /// <param name="borderThickness">Thickness of the border.</param>
        public UIBrush(System.Drawing.Color bkgColor, System.Drawing.Color borderColor, int borderThickness) {
            m_backColor = bkgColor; m_borderColor = borderColor; m_borderThickness = (short)borderThickness;
        }
        /// <summary>
        /// Initializes a new instance of the <see cref="UIBrush"/> class.
        /// </summary>
        /// <param name="image"></param>
        public UIBrush(System.Drawing.Image image) { ImageBrush.m_image = image; }
        /// <summary>
        /// Initializes a new instance of the <see cref="UIBrush"/> class.
        /// </summary>
        /// <param name="gradient"></param>
        public UIBrush(Renvaren.Drawing.GradientColor gradient) { m_gradient = gradient; }
        /// <summary>
        /// Performs application-defined tasks associated with freeing, releasing, or resetting unmanaged resources.
        /// </summary>
        virtual public void Dispose() { Reset(false); }

        internal bool ObjectIsShared {
            get { return (m_internalFlags & InternalBrushFlags.SharedObject) != 0; }
            set {
                // Clears the bit first, then sets it only for true.
                m_internalFlags &= ~InternalBrushFlags.SharedObject;
                if (value) m_internalFlags |= InternalBrushFlags.SharedObject;
            }
        }

        /// <summary>
        /// Each part is scaled only once: the ScaledSize and ScaledProperties flags block a second
        /// scale until a setter clears them.
        /// </summary>
        internal void Scale(float dx, float dy) {
            if (((m_internalFlags & InternalBrushFlags.ScaledSize) == 0)) {
                m_internalFlags |= InternalBrushFlags.ScaledSize;
                // A thickness of 0 or -1, meaning none, is left unscaled; for example, 2 at dx 1.5
                // becomes 3.
                if (m_borderThickness > 0) m_borderThickness = (short)(dx * m_borderThickness);
            }
            if (((m_internalFlags & InternalBrushFlags.ScaledProperties) == 0)) {
                m_internalFlags |= InternalBrushFlags.ScaledProperties;
                if (m_imageBrush != null) {
                    Point p = m_imageBrush.m_imageBrushProperties.RepeatBlockCenter;
                    Size sz = m_imageBrush.m_imageBrushProperties.RepeatBlockSize;
                    // Zero centre coordinates and sizes of 1 or less are kept as they are, so they
                    // are not scaled away to nothing.
                    if (p.X > 0) p.X = (int)(dx * p.X); if (p.Y > 0) p.Y = (int)(dy * p.Y);
                    if (sz.Width > 1) sz.Width = (int)(sz.Width * dx);
                    if (sz.Height > 1) sz.Height = (int)(sz.Height * dy);
                    m_imageBrush.m_imageBrushProperties.RepeatBlockCenter = p;
                    m_imageBrush.m_imageBrushProperties.RepeatBlockSize = sz;
                }
            }
        }

        /// <summary>
        /// Compare two UIBrush objects.
        /// </summary>
        /// <param name="src"></param>
        /// <returns></returns>

        public bool Equals(UIBrush src) {
            if (src == null ||
                m_backColor != src.m_backColor || m_borderThickness != src.m_borderThickness || m_borderColor != src.m_borderColor)
                return false;
            // An image brush on only one side means the brushes differ.
            if (m_imageBrush != null || src.m_imageBrush != null) {
                if (m_imageBrush != null && src.m_imageBrush != null) {
                    if (!m_imageBrush.Equals(src.m_imageBrush)) return false;
                } else return false;
            }


            // Gradients must both be absent or both present and equal.
            if (m_gradient != null && src.m_gradient != null) {
                if (!m_gradient.Equals(src.m_gradient)) return false;
            } else if (m_gradient != null || src.m_gradient != null) return false;

            return true;
        }


        /// <summary>
        /// Takes over the image brush from src and leaves src without one, so one image brush is
        /// never held by two brushes. The gradient object itself is shared.
        /// </summary>
        internal void Move(UIBrush src) {
            // Reset(false) detaches this brush's gradient handler without raising events.
            Reset(false);
            m_internalFlags = src.m_internalFlags;
            m_imageBrush = src.m_imageBrush; src.m_imageBrush = null;
            m_gradient = src.m_gradient;
            m_backColor = src.m_backColor;
            m_borderColor = src.m_borderColor;
            m_borderThickness = src.m_borderThickness;
        }

        /// <summary>
        /// Transfer a value UIBrush.
        /// </summary>
        /// <param name="src">The <see cref="UIBrush"/> object that sets, records, and conveys the value of a property of an object.</param>
        public void Copy(UIBrush src) {
            // Unlike Move, this copies the image brush and gradient, and raises one combined
            // change at the end.
            Reset(false);
            m_internalFlags = src.m_internalFlags;
            if (src.m_imageBrush != null)
                ImageBrush.Copy(src.m_imageBrush, ref m_internalFlags);

            // A gradient that cannot be drawn is not copied, so this brush is left without one.
            if (src.m_gradient != null && src.m_gradient.CanDraw)
                Gradient = new GradientColor(src.m_gradient);

            m_backColor = src.m_backColor;
            m_borderColor = src.m_borderColor;
            m_borderThickness = src.m_borderThickness;

            this.OnPropertyChanged(BrushProperty.All);
        }

        /// <summary>
        /// Draw the contents of the brush .
        /// </summary>
        /// <param name="e">Define painting routines. </param>
        /// <param name="dstRect">Define the rectangle where paint. </param>
        public void Draw(UIPaintEventArgs e, Rectangle dstRect) {
            Renvaren.UIElements.Internals.DrawObjects drObjects = new Renvaren.UIElements.Internals.DrawObjects();
            drObjects.Draw(e, this, dstRect);
            // Clears the temporary draw objects created for this one call.
            drObjects.Empty();
        }


        /// <summary>
        /// Get if the brush is null.
        /// </summary>
        /// <param name="b">Define the UIBrush. </param>
        /// <returns>True if the brush is NULL.</returns>
        public static bool IsNull(UIBrush b) { return b == null || b.IsNULL; }
        /// <summary>
        /// Get if the brush is supple a transparent brush.
        /// </summary>
        /// <param name="b">Define the UIBrush.</param>
        /// <returns>True if the brush is transparent or null.</returns>
        public static bool IsTransparentBrush(UIBrush b) { return b == null || b.IsTransparent; }
        /// <summary>
        /// Get if the brush is gradient brush.
        /// </summary>
        /// <param name="b">Define the UIBrush.</param>
        /// <returns>True only if the brush is not null and contains a valid gradient.</returns>
        public static bool IsGradientBrush(UIBrush b) { return b != null && b.m_gradient != null && b.m_gradient.CanDraw; }
        /// <summary>
        /// Get if the brush supple a Image.
        /// </summary>
        /// <param name="b">Define the UIBrush.</param>
        /// <returns>False if brush is null or not contain an Image.</returns>
        public static bool IsImageBrush(UIBrush b) { return b != null && b.m_imageBrush != null && b.m_imageBrush.m_image != null; }

        /// <summary>
        /// Gets thickness of UIBrush element.
        /// </summary>
        public static int GetBorderThickness(UIBrush b) {
            if (b == null)
                return 0;
            return b.m_borderThickness;
        }

        /// <summary>
        /// Resets the brush to its empty state.
        /// </summary>
        /// <param name="bSendEvent">true to raise the PropertyChanged event for the reset properties.</param>
        void Reset(bool bSendEvent) { 
            BrushProperty bp = ResetFill();

            // -1 means no border thickness set; IsEmpty relies on this value.
            m_borderThickness = -1;
			m_borderColor = Color.Transparent;
            if (m_gradient != null) {
                if (bSendEvent && m_gradient.CanDraw) bp |= BrushProperty.Gradiend;
                // Removes the handler before dropping the gradient so it no longer raises events
                // into this brush.
                m_gradient.PropertyChanged -= new EventHandler(OnGradiendChanged);
                m_gradient = null;
            }

            // Raises one event for everything that changed, and none if nothing did.
            if (bSendEvent && bp != BrushProperty.None) OnPropertyChanged(bp);
        }

        /// <summary>
        /// Resets the background value to its default state.
        /// </summary>
        public BrushProperty ResetFill() {
            BrushProperty bp = BrushProperty.None;
            // Reports BackColor as changed only if it held a visible or non-empty value.
            if (m_backColor != Color.Transparent && !m_backColor.IsEmpty) {
                bp |= BrushProperty.BackColor;
                m_backColor = Color.Transparent;
            }
            if (m_gradient != null && m_gradient.CanDraw) {
                bp |= BrushProperty.Gradiend;
                // Through the property setter, so the gradient handler is removed and a change
                // event is raised.
                Gradient = null;
            }

            if (m_imageBrush != null) {
                // ResetAll returns whether the image state actually changed.
                if (m_imageBrush.ResetAll(ref m_internalFlags))
                    bp |= BrushProperty.Image;
                m_imageBrush = null;
            }
            return bp;
        }

        /// <summary>
        /// Gets a value indicating whether the brush is empty.
        /// </summary>
        [Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public bool IsEmpty {
            get {
                // Empty needs transparent colours, thickness -1 and nothing to persist; a
                // thickness of 0 is not empty.
                return m_backColor.A == 0 && m_borderColor.A == 0 && m_borderThickness == -1 &&
                   !ShouldSerializeGradient() &&
                    !ShouldSerializeImage() && !ShouldSerializeImageBrushProperties() && !ShouldSerializeImageLayout();
            }
        }

        /// <summary>
        /// Gets a value indicating whether the brush is empty (without image border).
        /// </summary>
        [Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public bool IsNULL {
            get {
                // IsNULL means nothing would be drawn: no fill, no image, and no visible border.
                if (m_backColor.A != 0 || (m_gradient != null && m_gradient.CanDraw))
                    return false;

                if (m_imageBrush != null && m_imageBrush.m_image != null)
                    return false;

                return m_borderThickness <= 0 || m_borderColor.A == 0;
            }
        }

        /// <summary>
        /// Set brush of the style undrawable (border is noting changed).
        /// </summary>
        public void MakeNULL() {
            Reset(true);
            // Reset leaves the border thickness at -1 and border colour transparent, so only the
            // fill needs setting here.
            m_backColor = Color.Transparent;
        }

        /// <summary>
        /// Gets a value indicating whether the brush is transparent.
        /// </summary>
        [Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public bool IsTransparent {
            get {
                // Opaque back colour or a drawable gradient makes the brush non-transparent; an
                // image counts only when it has a solid fill.
                if (m_backColor.A == 255)
                    return false;
                if (m_gradient != null && m_gradient.CanDraw)
                    return false;
                if (m_imageBrush != null && m_imageBrush.m_image != null && m_imageBrush.HasSolidFill)
                    return false;
                return m_backColor.A < 255;
            }
        }

        internal bool HasFill {
            get{
                if (m_backColor.A >0 || (m_imageBrush != null && m_imageBrush.m_image != null))
                    return true;
                return m_gradient!=null && m_gradient.CanDraw;
            }
        }

        internal bool HasSolidFill {
            get {
                // Solid only with a fully opaque back colour and no image or drawable gradient
                // over it.
                if (m_backColor.A == 255)
                    return (m_imageBrush == null || m_imageBrush.m_image == null) && (m_gradient == null || !m_gradient.CanDraw);
                return false;
            }
        }
      
        /// <summary>
        /// Gets or sets the solid color over which the Brush is painted
        /// </summary>
        public System.Drawing.Color BackColor {
            get { return m_backColor; }
            set {
                // Color.Empty is stored as Transparent, so two "none" values never compare as
                // different.
                if (value.IsEmpty)
                    value = Color.Transparent;

                if (m_backColor != value) {
                    m_backColor = value;
                    this.OnPropertyChanged(BrushProperty.BackColor);
                }
            }
        }

        /// <summary>
        /// Gets or sets a value that represents a <see cref="Renvaren.Drawing.GradientColor"/>. The draw brush is based on a gradient.
        /// </summary>
        public Renvaren.Drawing.GradientColor Gradient {
            get { 
                // Reading creates a horizontal gradient through the setter, which also raises a
                // Gradient change event.
                if ( m_gradient == null ){
                    Gradient = new GradientColor(FillDirection.Horizontally);
                }
                return m_gradient;
            }
            set {
                // Moves the change handler from the old gradient to the new one so only the
                // current gradient raises events.
                if (m_gradient != value) {
                    if (m_gradient != null)
                        m_gradient.PropertyChanged -= new EventHandler(OnGradiendChanged);
                    m_gradient = value;
                    if (m_gradient != null)
                        m_gradient.PropertyChanged += new EventHandler(OnGradiendChanged);
                    this.OnPropertyChanged(BrushProperty.Gradiend);
                }
            }
        }

        /// <summary>
        /// Determines a value indicating whether the <see cref="Gradient"/> property should be persisted.
        /// </summary>
        /// <returns>true if the Gradient property should be persisted; otherwise, false.</returns>
        protected internal virtual bool ShouldSerializeGradient() { return IsGradientBrush(this); }
        /// <summary>
        /// Resets the <see cref="Gradient"/> property to its default value.
        /// </summary>
        protected virtual void ResetGradient() { this.Gradient = null; }
    

        /// <summary>
        /// Gets or sets the width of the brush border.
        /// </summary>
        public int BorderThickness {
            get { return m_borderThickness; }
            set {
                // The comparison uses the short cast, so values differing only above 16 bits count
                // as unchanged.
                if (m_borderThickness != (short)value) {
                    // Any negative value is stored as -1.
                    if (value < 0) value = -1;
                    // A new thickness is in unscaled units, so the next Scale applies again.
                    m_internalFlags &= ~InternalBrushFlags.ScaledSize;
                    m_borderThickness = (short)value;
                    this.OnPropertyChanged(BrushProperty.BorderThickness);
                }
            }
        }

        /// <summary>
        /// Gets or sets the <see cref="System.Drawing.Color"/> of the UIBrush.
        /// </summary>
        public System.Drawing.Color BorderColor {
            get { return m_borderColor; }
            set {
                if (value.IsEmpty)
                    value = Color.Transparent;

                if (m_borderColor != value) {
                    m_borderColor = value;
                    this.OnPropertyChanged(BrushProperty.BorderColor);
                }
            }
        }



        /// <summary>
        /// Sets image associated with this brush (image will be destroyed at object destruction).
        /// </summary>
        public System.Drawing.Image Image {
            get {
                if (m_imageBrush == null)
                    return null;
                return m_imageBrush.m_image;
            }
            set {
                // SetImage returns true only when the image actually changed.
                if (ImageBrush.SetImage(value, ref m_internalFlags))
                    this.OnPropertyChanged(BrushProperty.Image);
            }
        }

        /// <summary>
        /// Determines a value indicating whether the <see cref="Image"/> property should be persisted.
        /// </summary>
        /// <returns>true if the Image property should be persisted; otherwise, false.</returns>
        protected internal virtual bool ShouldSerializeImage() { return m_imageBrush != null && m_imageBrush.m_image != null; }
        /// <summary>
        /// Resets the <see cref="Image"/> property to its default value.
        /// </summary>
        protected virtual void ResetImage() {
            // Only raises the event when an image was actually cleared.
            if (m_imageBrush != null && m_imageBrush.ResetImage(ref m_internalFlags))
                this.OnPropertyChanged(BrushProperty.Image);
        }
        /// <summary>
        /// Gets or sets a value indicating whether the <see cref="Image"/> property is shared.
        /// </summary>
        [Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public bool SharedImage {
            get { return (m_internalFlags & InternalBrushFlags.SharedImage) != 0; }
            set {
                if (value)
                    m_internalFlags |= InternalBrushFlags.SharedImage;
                else
                    m_internalFlags &= ~InternalBrushFlags.SharedImage;
            }
        }       
        /// <summary>
        /// Gets or sets a value indicating properties for image layout.
        /// </summary>
        public ImageBrushProperties ImageBrushProperties {
            get {
                if (m_imageBrush == null)
                    return ImageBrushProperties.Empty;
                return m_imageBrush.m_imageBrushProperties;
            }
            set {
                ImageBrush.m_imageBrushProperties = value;
            }
        }

        /// <summary>
        /// Set UIBrush properties (size is allready scaled).
        /// </summary>
        /// <param name="value">Source brush properties.</param>
        internal void SetImageBrushPropertiesAsScaled( ImageBrushProperties value ) {          
            // The values are already scaled, so Scale must not scale them again.
            m_internalFlags |= InternalBrushFlags.ScaledProperties;
            ImageBrush.m_imageBrushProperties = value;
        }

        /// <summary>
        /// Determines a value indicating whether the <see cref="ImageBrushProperties"/> property should be persisted.
        /// </summary>
        /// <returns>true if the ImageBrushProperties property should be persisted; otherwise, false.</returns>
        protected internal virtual bool ShouldSerializeImageBrushProperties() { return !ImageBrushProperties.IsEmpty; }
        /// <summary>
        /// Replaces the fill with a solid colour and clears gradient and image; a negative
        /// thickness leaves the current border width as it is.
        /// </summary>
        internal void SetBrush( System.Drawing.Color col, System.Drawing.Color border, int thickness, bool bSendNtf){
            if( m_gradient != null )
                m_gradient.Reset();
            if( m_imageBrush != null ) 
                m_imageBrush.ResetAll(ref m_internalFlags);

            m_backColor = col;
            m_borderColor = border;
            if (thickness >= 0) { 
                m_internalFlags &= ~InternalBrushFlags.ScaledSize; 
                m_borderThickness = (short)thickness; 
            }
			if( bSendNtf ){
                // BorderThickness is reported only when a thickness was applied.
                this.OnPropertyChanged((BrushProperty)((int)BrushProperty.BackColor | (int)BrushProperty.BorderColor | ((thickness < 0) ? (int)BrushProperty.None : (int)BrushProperty.BorderThickness)));
            }
        }

        internal void SetBrush(Renvaren.Drawing.GradientColor col, System.Drawing.Color border, int thickness, bool bSendNtf){
            if( m_imageBrush != null ) 
                m_imageBrush.ResetAll(ref m_internalFlags);

            // The back colour follows the gradient start colour, so the brush keeps a fill colour
            // of its own. No PropertyChanged handler is attached to the gradient.
            m_backColor = col.StartColor;
            m_gradient = col;
            m_borderColor = border;
            if (thickness >= 0) { 
                m_internalFlags &= ~InternalBrushFlags.ScaledSize; 
                m_borderThickness = (short)thickness; 
            }
            if (bSendNtf) {
                this.OnPropertyChanged((BrushProperty)((int)BrushProperty.Gradiend | (int)BrushProperty.BorderColor | ((thickness < 0) ? (int)BrushProperty.None : (int)BrushProperty.BorderThickness)));
            }
        }

        /// <summary>
        /// Resets the ImageBrushProperties value to its default state.
        /// </summary>
        virtual public void ResetImageBrushProperties() { this.ImageBrushProperties = ImageBrushProperties.Empty; }

		/// <summary>
		/// Gets or sets a value define image ayout.
		/// </summary>
		public ImageLayout ImageLayout {
			get{ 
				if ( m_imageBrush == null )
					return ImageLayout.Tile;
				return m_imageBrush.m_imageLyout;
			}
			set { 
                // Setting the default Tile value does not create an image brush.
                if (m_imageBrush == null && value == ImageLayout.Tile) return;

                // The ImageBrush getter creates the image brush if needed, so m_imageBrush is
                // non-null on the next line.
                if (ImageBrush.m_imageLyout != value) {
                    m_imageBrush.m_imageLyout = value;
                    OnPropertyChanged(BrushProperty.ImageLayout);
                }
			}
		}

        /// <summary>
        /// Determines a value indicating whether the <see cref="ImageLayout"/> property should be persisted.
        /// </summary>
        /// <returns>true if the ImageLayout property should be persisted; otherwise, false.</returns>
        protected internal virtual bool ShouldSerializeImageLayout() { return (m_imageBrush == null) ? false : (m_imageBrush.m_imageLyout != Renvaren.UIElements.ImageLayout.Tile); }
        /// <summary>
        /// Resets the ImageLayout value to its default state.
        /// </summary>
        virtual public void ResetImageLayout() { this.ImageLayout = ImageLayout.Tile; }


        /// <summary>
        /// Occurs when one of the <see cref="UIBrush"/> properties changes.
        /// </summary>
        public event UIBrushEventHandler PropertyChanged {
            // Synchronized add and remove lock the brush instance when handlers change.
            [MethodImpl(MethodImplOptions.Synchronized)]
            add { m_propertyChanged += value; }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove { m_propertyChanged -= value; }
        }


        /// <summary>
        /// Raises the UIBrush.PropertyChanged event.
        /// </summary>
        /// <param name="property">A UIBrushProperty that vontains the event data.</param>
        protected internal virtual void OnPropertyChanged( BrushProperty property ) {
            // No events are raised while the brush is locked.
            if (m_propertyChanged != null && (m_internalFlags & InternalBrushFlags.IsLocked) == 0)
                m_propertyChanged(this, new UIBrushEventArgs(property));
        }

        private void OnGradiendChanged(object sender, EventArgs e) {
            this.OnPropertyChanged(BrushProperty.Gradiend);
        }

        internal bool HasPropertyChangedEvent
        {
            get { return m_propertyChanged != null; }
        }


    }





}
