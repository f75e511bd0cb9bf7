/*
 * Declares a subject that also subscribes and unsubscribes bool-returning callbacks taking only
 * event arguments, one event at a time, alongside the inherited observer members.
 */
using System;
using SelnoTix.Utility.ASErrorHandling;

namespace SelnoTix.Utilities.ASDesignPatterns.ASObserverPattern
{
    public delegate bool ASyncUpdate(EventArgs args);

    public interface ICallbackSubject : ISubject
    {   
        void SubscribeWithCallBack(ASyncUpdate callback,
                                    IEvent whichEvent);

        void Unsubscribe(ASyncUpdate callback,
                                  IEvent whichEvent);
    }
}
