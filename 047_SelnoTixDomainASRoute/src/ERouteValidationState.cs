using SelnoTix.Foundation.ASWebServices.FlightPlanValidationAndRouteAssistanceServiceReference;
using System.Collections.Generic;
using System.ComponentModel;

namespace SelnoTix.Domain.ASRoute
{
    using ASInterfaces.EntityInterfaces;

    /// <summary>
    /// In addition to the <see cref="ERouteState"/>, this class adds detailed information about the validation results
    /// received by services and UIs.
    /// </summary>
    public class ERouteValidationState : INotifyPropertyChanged
    {
        /// <summary>
        /// Null means the check has not reported; IsValid treats null differently from false.
        /// </summary>
        private bool? m_IsNavValid;

        private bool? m_IsCFMUValid;

        private string m_NavValidationMessage;

        private string m_CFMUValidationMessage;
        /// <summary>
        /// Public fields, null until a caller assigns them; assigning them raises no
        /// PropertyChanged.
        /// </summary>
        public List<IFPSError> NMValidationErrors;
        public List<InputValidationError> NMInputErrors;

        /// <summary>
        /// Defaults to true. Changing it raises no notification, though IsValid reads it on every
        /// get.
        /// </summary>
        public bool IsSubjectToNMValidation { get; set; } = true;

        private readonly object stateLock = new object();

        /// <summary>
        /// Default constructor.
        /// </summary>
        public ERouteValidationState()
        {
        }

        /// <summary>
        /// Convenience constructor.
        /// </summary>
        public ERouteValidationState(bool? isNavValid, bool? isCfmuValid, string navValidationMessage, string cfmuValidationMessage)
        {
            // Events raised here reach no one, since nothing can have subscribed during
            // construction.
            IsNAVValid = isNavValid;
            IsRegionValid = isCfmuValid;
            NavValidationMessage = navValidationMessage;
            CFMUValidationMessage = cfmuValidationMessage;
        }

        public void SetStates(bool? isNavValid, bool? isCfmuValid, string navValidationMessage, string cfmuValidationMessage)
        {
            // Makes the four assignments one unit against other SetStates calls; PropertyChanged
            // handlers run while the lock is held.
            lock (stateLock)
            {
                IsNAVValid = isNavValid;
                IsRegionValid = isCfmuValid;
                NavValidationMessage = navValidationMessage;
                CFMUValidationMessage = cfmuValidationMessage;
            }
        }
        /// <summary>
        /// If the SOBT<=now, the routes coming from the AIMS DB (e.g. an imported slot) is subject to NM validation, or more likely, to a NAV validation.
        ///
        /// Only of those two states are ok, the IsValid for this instance is true.
        ///
        /// If not (validation subject) the flight route is valid only if the NAV validation is ok.
        /// </summary>
        public bool? IsNAVValid
        {
            get => m_IsNavValid;

            private set
            {
                // IsValid is computed from this value, so it is notified as well.
                m_IsNavValid = value;
                RaisePropertyChanged(nameof(IsNAVValid));
                RaisePropertyChanged(nameof(IsValid));
            }
        }

        /// <summary>
        /// If the SOBT>now, the routes coming from the AIMS DB (SOBT) is subject to CFMU validation.
        /// Otherwise, the flight route is validate only if the NAV validation is ok.
        /// </summary>
        public bool? IsRegionValid
        {
            get => m_IsCFMUValid;

            private set
            {
                // IsValid is computed from this value, so it is notified as well.
                m_IsCFMUValid = value;
                RaisePropertyChanged(nameof(IsValid));
                RaisePropertyChanged(nameof(IsRegionValid));
            }
        }

        /// <summary>
        /// Examples as (NAV, region): (null,null) gives null; (false,any) gives false; (null,false)
        /// gives false. With IsSubjectToNMValidation false, (true,null) gives true. With it true,
        /// (null,true) gives true and (true,null) gives false.
        /// </summary>
        public bool? IsValid
        {
            get
            {
                if ((IsNAVValid == null) && (IsRegionValid == null))
                    return null;

                if (IsNAVValid == null && IsRegionValid == false)
                {
                    return false;
                }

                if (IsNAVValid == false)
                {
                    return false;
                }

                if (!IsSubjectToNMValidation)
                {
                    return true;
                }

                if (IsRegionValid == true)
                {
                    return true;
                }
                // Reached only when IsRegionValid is not true, so this yields false.
                return IsNAVValid == true && IsRegionValid == true;

            }
        }

        public string NavValidationMessage
        {
            get => m_NavValidationMessage;

            private set
            {
                // ValidationMessage is computed from this field, so it is notified too.
                m_NavValidationMessage = value;
                RaisePropertyChanged(nameof(NavValidationMessage));
                RaisePropertyChanged(nameof(ValidationMessage));
            }
        }

        public string CFMUValidationMessage
        {
            get => m_CFMUValidationMessage;

            private set
            {
                m_CFMUValidationMessage = value;
                RaisePropertyChanged(nameof(CFMUValidationMessage));
                RaisePropertyChanged(nameof(ValidationMessage));
            }
        }

        public string ValidationMessage
        {
            // The CFMU message is shown only when NAV passed and the region check failed;
            // otherwise the NAV message, even if it is null.
            get => IsNAVValid == true && IsRegionValid == false ? m_CFMUValidationMessage : m_NavValidationMessage;

        }

        private void RaisePropertyChanged(string propertyName)
        {
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(propertyName));
        }

        public event PropertyChangedEventHandler PropertyChanged;
    }
}
