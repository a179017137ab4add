using System;
using System.Windows.Forms;
using System.Windows.Forms.Design.Behavior;

namespace Renvaren.UIElements.Design.Behavior
{
    /// <summary>
    /// Defines a designer behavior that ignores drag and drop operations.
    /// </summary>
    public class TransparentBehavior : System.Windows.Forms.Design.Behavior.Behavior
    {
        /// <summary>
        /// Kept so the behavior stays tied to the designer that created it; none of the empty drag
        /// handlers below reads it.
        /// </summary>
        private UIElementDesigner m_designer;

        /// <summary>
        /// Initializes a new instance of the <see cref="TransparentBehavior"/> class.
        /// </summary>
        public TransparentBehavior(UIElementDesigner designer)
        {
            // The designer is stored as given, with no null check.
            m_designer = designer;
        }

        /// <summary>
        /// Occurs when an object is dropped into the scope of this behavior.
        /// </summary>
        /// <param name="g">The glyph associated with this behavior. </param>
        /// <param name="e">A <see cref="DragEventArgs"/> that contains the event data. </param>
        public override void OnDragDrop(Glyph g, DragEventArgs e)
        {
        }

        /// <summary>
        /// Occurs when an object is dragged into the scope of this behavior.
        /// </summary>
        /// <param name="g">The glyph associated with this behavior. </param>
        /// <param name="e">A <see cref="DragEventArgs"/> that contains the event data. </param>
        public override void OnDragEnter(Glyph g, DragEventArgs e)
        {
        }

        /// <summary>
        /// Occurs when an object is dragged out of the scope of this behavior.
        /// </summary>
        /// <param name="g">The glyph associated with this behavior. </param>
        /// <param name="e">An <see cref="EventArgs"/> that contains the event data. </param>
        public override void OnDragLeave(Glyph g, EventArgs e)
        {
        }

        /// <summary>
        /// Occurs when an object is dragged (but not dropped) into the scope of this behavior.
        /// </summary>
        /// <param name="g">The glyph associated with this behavior. </param>
        /// <param name="e">A <see cref="DragEventArgs"/> that contains the event data. </param>
        public override void OnDragOver(Glyph g, DragEventArgs e)
        {
        }

        /// <summary>
        /// Occurs when Windows Forms needs feedback for drag-and-drop operations.
        /// </summary>
        /// <param name="g">The current glyph</param>
        /// <param name="e">A <see cref="GiveFeedbackEventArgs" /> object indicating effect the drag-and-drop operation should use.</param>
        public override void OnGiveFeedback(Glyph g, GiveFeedbackEventArgs e)
        {
        }


    }
}
