/*
 * A RelayCommand<object> for flap setting clicks that rejects a null execute delegate. The
 * one-argument constructor supplies no can-execute delegate.
 */
using System;
using GalaSoft.MvvmLight.Command;

namespace SelnoTix.FlightPlanning.ViewModel.Runway_Analysis
{
    public class FlapSettingsClickedCommand : RelayCommand<object>
    {
        private readonly Action<object> _ExecuteMethod;
        private readonly Func<object, bool> _CanExecuteMethod;

        public FlapSettingsClickedCommand(Action<object> executeMethod, Func<object, bool> canExecuteMethod)
            : base(executeMethod, canExecuteMethod)
        {
            // This check runs after the base constructor, which has already received the delegate.
            if (executeMethod == null)
            {
                throw new ArgumentNullException("executeMethod", "Delegate Command Delegates Cannot Be Null");
            }

            _ExecuteMethod = executeMethod;
            _CanExecuteMethod = canExecuteMethod;
        }

        /// <summary>
        /// Passes null as the can-execute delegate.
        /// </summary>
        public FlapSettingsClickedCommand(Action<object> executeMethod)
            : this(executeMethod, null)
        {
        }
    }
}
