using System.ComponentModel;

namespace Renvaren.UIElements {
    /// <summary>
    /// Provides data for a cancelable action on an option item.
    /// </summary>
    public class UIOptionActionEventArgs : CancelEventArgs {
        /// <summary>
        /// The option item the cancelable action applies to; subscribers set Cancel to prevent the
        /// action.
        /// </summary>
        OptionLabel m_item;

        /// <summary>
        /// Initializes a new instance of the <see cref="UIOptionActionEventArgs"/> class.
        /// </summary>
        /// <param name="item">The option item the action applies to.</param>
        public UIOptionActionEventArgs(OptionLabel item) {
            m_item = item;
        }

        /// <summary>
        /// Gets the option item the action applies to.
        /// </summary>
        public OptionLabel Item {
            get { return m_item; }
        }
    }
}
