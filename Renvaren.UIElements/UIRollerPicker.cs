using System;
using Renvaren.UIElements;
using System.ComponentModel;
using System.Drawing;

namespace Renvaren.UIElements
{
    /// <summary>
    /// Represents a rolled out <see cref="UIComboBox"/>.
    /// </summary>
    public class UIRollerPicker : UIComboBox
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="UIRollerPicker"/> class.
        /// </summary>
        public UIRollerPicker()
        {
        }

        /// <summary>
        /// Releases the unmanaged resources used by the picker and optionally releases the managed resources.
        /// </summary>
        /// <param name="disposing">true to release both managed and unmanaged resources; false to release only unmanaged resources.</param>
        protected override void Dispose(bool disposing)
        {
            base.Dispose(disposing);
        }

		/// <summary>
		/// Creates a roller in a drop down.
		/// </summary>
		/// <returns>Created control.</returns>
        protected override UIControl CreateDropDownContent()
        {
            UIRoller listView = new UIRoller();
            listView.Font = new Font("Tahoma", 16, FontStyle.Regular);
            listView.SelectedIndexChanged += new SelectedIndexChangedEventHandler(OnSelectedIndexChanged);
            listView.Click += new UIMouseEventHandler(OnDropDownClick);
            return listView;
        }

        /// <summary>
        /// Called when the drop down content is clicked.
        /// </summary>
        /// <param name="sender">Object that send event.</param>
        /// <param name="e">Configuration of <see cref="OnDropDownClick"/> event.</param>
        protected override void OnDropDownClick(object sender, UIMouseEventArgs e)
        {
			base.OnDropDownClick(sender, e);
        }
        /// <summary>
        /// Called before the drop-down button is pressed.
        /// </summary>
        /// <param name="args">Event parameters.</param>
        protected override void OnDroppingDown(System.ComponentModel.CancelEventArgs args)
        {
			UIRoller lister = ListView as UIRoller;
			if (lister != null)
			{
				int maxWidth = Width;
				// A pending layout is applied first so the optimal cell size is measured on
				// current content.
				if (lister.HasFlags(ElementInternalFlags.LayoutUpdated))
					lister.UpdateLayout();
				int maxTemplateWidth = lister.GetOptimalCellSize().Width;
				// The drop down is never narrower than the picker itself, but widens to fit the
				// widest cell.
				if (maxWidth < maxTemplateWidth)
					maxWidth = maxTemplateWidth;

				// Auto sizing is turned off so the width set here is not overridden.
				lister.AutoSize = false;
				lister.Size = new Size(maxWidth, lister.Height);

				base.OnDroppingDown(args);
				// Focus is given after the base has shown the drop down.
				lister.Focus();
			}
			else
				base.OnDroppingDown(args);
        }
    }
}
