using System;

namespace Renvaren.UIElements
{
    /// <summary>
    /// Provides additional data for the <see cref="UIPageView.SpinChanged"/> event.
	/// Implemented exclusively for the WindowsMobile CE 5 platform.
    /// </summary>
    public class UISpinChangedEventArgs : EventArgs
    {
        private int m_increaseRate;

        /// <summary>
        /// Initializes a new instance of the <see cref="UISpinChangedEventArgs"/> class.
        /// </summary>
        /// <param name="increaseRate"></param>
        public UISpinChangedEventArgs(int increaseRate)
        {
            // The rate is fixed at construction; the event data cannot be changed afterwards.
            this.m_increaseRate = increaseRate;
        }

        /// <summary>
        /// The IncreaseRate represents the growing of time step.
		/// When an user scrolls the columns of a time picker, in case the user hasn't scrolled another step within a specific time, 
		/// then the value of scrolled column is additionally increased by a greater time step than in the previous case.
		/// The IncreaseRate is then used to determine the bigger time step.
        /// </summary>
        public int IncreaseRate
        {
            get { return this.m_increaseRate; }
        }
    }
}
