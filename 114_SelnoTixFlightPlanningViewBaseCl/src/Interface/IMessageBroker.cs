/*
 * Publish-subscribe contract: callbacks are registered and unregistered per Type, and Notify
 * publishes a message.
 */
using System;

namespace SelnoTix.FlightPlanningViewBaseClasses.Interface
{
    public interface IMessageBroker
    {
        void RegisterForNotification(Type type, Action<IMessage> action);

        void Notify<T>(T val) where T : IMessage;
        void UnregisterForNotification(Type type, Action<IMessage> action);
    }
}
