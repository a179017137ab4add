namespace Renvaren.UIElements
{
    /// <summary>
    /// Option view item event args class
    /// </summary>
    public class UIOptionItemEventArgs
    {
        OptionSectionCollection m_section;
        OptionLabel m_item;

        /// <summary>
        /// Creates a new <see cref="UIOptionItemEventArgs"/>
        /// </summary>
        /// <param name="element">The option view label that was raising the event</param>
        /// <param name="section">The option view section that was raising the event</param>
        public UIOptionItemEventArgs(OptionLabel element, OptionSectionCollection section)
        {
            m_item = element;
            m_section = section;
        }

        /// <summary>
        /// Gets the option view item that have raised this event
        /// </summary>
        public OptionLabel Item
        {
            get { return m_item; }
        }

        /// <summary>
        /// Gets the option view section that have raised this event
        /// </summary>
        public OptionSectionCollection Section
        {
            get { return m_section; }
        }
    }
}
