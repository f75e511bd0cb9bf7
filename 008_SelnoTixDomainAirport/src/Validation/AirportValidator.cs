/*
 * Holds an airport and decides whether it may be selected, publishing the result through two
 * properties that raise PropertyChanged. SetSelectabilityStatus compares the airport's longest
 * runway with a minimum and sets the status and the message together. Both setters are private, so
 * that method is the only way either value changes.
 */
using System.ComponentModel;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Utility.ASUnits.Length;

namespace SelnoTix.Domain.Airport.Validation
{
    public abstract class AirportValidator : INotifyPropertyChanged
    {
        public IAirport Airport { get; set; }

        #region IGetSetSettings

        public event PropertyChangedEventHandler PropertyChanged;

        protected void NotifyPropertyChanged(string propertyName)
        {
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(propertyName));
        }

        #endregion

        #region Airport validation

        public string SelectabilityStatusMessage
        {
            get => _selectabilityStatusMessage;
            private set
            {
                _selectabilityStatusMessage = value;
                NotifyPropertyChanged(nameof(SelectabilityStatusMessage));
            }
        }

        private string _selectabilityStatusMessage;

        public AirportSelectabilityStatus SelectabilityStatus
        {
            get => this._selectabilityStatus;
            private set
            {
                this._selectabilityStatus = value;
                this.NotifyPropertyChanged(nameof(SelectabilityStatus));
            }
        }

        private AirportSelectabilityStatus _selectabilityStatus;

        public void SetSelectabilityStatus(ASLength minimumRunwayLength)
        {
            // A null minimum is treated as zero.
            if (minimumRunwayLength == null)
                minimumRunwayLength = ASLength.Zero;

            // The test is strictly less-than, so a longest runway of 2000 against a minimum of
            // 2000 is still Valid.
            if (ConvertExtensionMethods.LongestRunwayLength(Airport) < minimumRunwayLength)
            {
                SelectabilityStatus = AirportSelectabilityStatus.InvalidRunwayLength;
                SelectabilityStatusMessage = "Minimum runway length requirement not met";
                return;
            }

            // The status is set before the message, so listeners get two notifications in that
            // order. Valid clears the message to null.
            SelectabilityStatus = AirportSelectabilityStatus.Valid;
            SelectabilityStatusMessage = null;
        }
        #endregion
    }
}
