/*
 * Exposes a MEL item number, a list of limitations and a limits array as plain settable properties
 * for bindings to read. Every observer and guide interface method throws NotSupportedException, so
 * none of them can be called on this type.
 */
using SelnoTix.Domain.ASFlight.Entity.Mel;
using SelnoTix.FlightPlanningViewBaseClasses.Enums;
using SelnoTix.FlightPlanningViewBaseClasses.Interface;
using SelnoTix.FlightPlanningViewBaseClasses.Validation;
using SelnoTix.UIInfrastructure.ViewModels;
using SelnoTix.Utilities.ASDesignPatterns.ASObserverPattern;
using SelnoTix.Utility.ASErrorHandling;
using System;
using System.Collections.Generic;

namespace SelnoTix.FlightPlanning.View.DesignData
{
    public class MinEquipmentListViewModelDesignData: ASViewModelBase, IObserver, IGuideEnabledViewModel
    {
        public string MelItemNo { get; set; }

        public List<EMelLimitation> Limitations { get; set; }

        public string[] Limits { get; set; }

        /// <summary>
        /// Any call throws, so a subject that notifies this object will get an exception instead of
        /// a handled or unhandled flag.
        /// </summary>
        public bool Update(ISubject source, IEvent raisedEvent, EventArgs args = null)
        {
            throw new NotSupportedException();
        }

        public void OnExceptionoccurred(ASException ex)
        {
            throw new NotSupportedException();
        }

        /// <summary>
        /// Guide code cannot ask this type whether a change is allowed; the call throws rather than
        /// answering.
        /// </summary>
        public bool CanAcceptGuideChange(GuideItemChange guideChange)
        {
            throw new NotSupportedException();
        }

        public ValidationState GetValidationState()
        {
            throw new NotSupportedException();
        }

        public void SelectedGuideItemChanged(GuideItemTypes selectedGuideType)
        {
            throw new NotSupportedException();
        }
    }
}
