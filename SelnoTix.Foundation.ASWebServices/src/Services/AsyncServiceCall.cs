using System;
using System.ComponentModel;
using System.ServiceModel;
using System.ServiceModel.Description;
using System.Threading.Tasks;

namespace SelnoTix.Foundation.ASWebServices.Services
{
    /// <summary>
    /// The result of an XxxAsync call of a client, handed to its XxxCompleted event; Result throws
    /// the call's error.
    /// </summary>
    public class ServiceCallCompletedEventArgs<TResult> : AsyncCompletedEventArgs
    {
        private readonly TResult m_Result;

        public ServiceCallCompletedEventArgs(TResult result, Exception error, object userState) : base(error, false, userState)
        {
            m_Result = result;
        }

        public TResult Result
        {
            get
            {
                RaiseExceptionIfNecessary();
                return m_Result;
            }
        }
    }

    /// <summary>
    /// Runs one operation of a client's XxxAsync on a channel of its own (so that closing the client
    /// right after the start does not cut the call off) and raises the completion on the starting
    /// thread's synchronization context, as a generated client's InvokeAsync does.
    /// </summary>
    public static class AsyncServiceCall
    {
        public static void Start<TChannel, TResult, TArgs>(ServiceEndpoint endpoint, Func<TChannel, TResult> call,
            Func<TResult, Exception, TArgs> completedArgs, Action<TArgs> raise)
        {
            var factory = new ChannelFactory<TChannel>(endpoint.Binding, endpoint.Address);
            AsyncOperation operation = AsyncOperationManager.CreateOperation(null);
            Task.Run(() =>
            {
                TResult result = default(TResult);
                Exception error = null;
                try
                {
                    result = call(factory.CreateChannel());
                    factory.Close();
                }
                catch (Exception ex)
                {
                    error = ex;
                    factory.Abort();
                }
                operation.PostOperationCompleted(_ => raise(completedArgs(result, error)), null);
            });
        }
    }
}
