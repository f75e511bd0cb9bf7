/*
 * Exposes one event, FocusRequested, through which implementers signal that focus is wanted.
 */
using System;

namespace SelnoTix.FlightPlanning.ViewModel
{
    public interface IRequestFocus
    {
        event EventHandler<FocusRequestedEventArgs> FocusRequested;
    }
}
