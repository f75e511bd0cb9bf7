/*
 * Delegate for progress callbacks that receive a sender and ASProgressEventArgs.
 */
using System;

namespace SelnoTix.Utilities.ASDesignPatterns.ASObserverPattern
{
    public delegate void ProgressEventHandler(Object sender, ASProgressEventArgs args);
}
