/*
 * Carries the current and proposed OptionLabel for an option-view selection change; because it
 * derives from CancelEventArgs, a handler can set Cancel to veto the change.
 */
using System.ComponentModel;
using System.Xml.Serialization;
using Renvaren.UIElements.Resources;

namespace Renvaren.UIElements
{
    public class UIOptionViewSelectionEventArgs : CancelEventArgs
    {
        internal OptionLabel m_oldItem;
        private OptionLabel m_newItem;

        public UIOptionViewSelectionEventArgs(OptionLabel oldItem, OptionLabel newItem)
        {
            m_oldItem = oldItem;
            m_newItem = newItem;
        }

        /// <summary>
        /// Returns the selection in effect before the change.
        /// </summary>
        public OptionLabel SelectedItem 
        {
            get
            {
                return m_oldItem;
            }
        }
        
        public OptionLabel NewSelection 
        {
            get
            {
                return m_newItem;
            }
        }
    }
}
