using System.ComponentModel;

namespace WelneVex.Models.ViewModels
{
    /// <summary>
    /// ViewModel for media player 
    /// </summary>
    internal class MediaPlayerViewModel : INotifyPropertyChanged
    {
        #region Events & Delegates

        /// <summary>
        /// PropertyChanged event occurs when any property value changed 
        /// </summary>
        public event PropertyChangedEventHandler PropertyChanged;

        #endregion Events & Delegates

        #region Methods

        /// <summary>
        /// Raise the PropertyChanged event 
        /// </summary>
        /// <param name="propertyName">Property name</param>
        private void RaisePropertyChangedEvent(string propertyName)
        {
            // The ?. check means that when there are no subscribers nothing is raised, rather than
            // an exception being thrown.
            this.PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(propertyName));
        }

        #endregion Methods

        #region Properties

        /// <summary>
        /// Track remaining time
        /// </summary>
        private System.TimeSpan remainingTime = new System.TimeSpan(0, 0, 0);
        /// <summary>
        /// Track remaining time
        /// </summary>
        public System.TimeSpan RemainingTime
        {
            get
            {
                return remainingTime;
            }
            set
            {
                remainingTime = value;
                // Raised on every assignment, even when the value is unchanged; the string must
                // match the property name exactly or bindings will not refresh.
                RaisePropertyChangedEvent("RemainingTime");
            }
        }

        #endregion Properties
    }
}
