// Client proxy of the WX data service: the METARs and TAFs of a list of airports.
namespace SelnoTix.Foundation.ASWebServices.WXDataServiceReference
{
    using System;
    using System.Data;
    using System.ServiceModel;
    using System.ServiceModel.Channels;
    using SelnoTix.Foundation.ASWebServices.Services;

    [ServiceContract(Namespace = "http://selnotix.aswebservices/wxdata")]
    public interface IWXData
    {
        /// <summary>
        /// This is the operation that the call lambda of LoadWXForAllAptICAOsInAnAreaAsync invokes;
        /// both its input and its result are DataSets.
        /// </summary>
        [OperationContract] DataSet LoadWXForAllAptICAOsInAnArea(DataSet aptICAOs, string userName, string password);
        /// <summary>
        /// Unlike the other two operations, it takes no credentials.
        /// </summary>
        [OperationContract] string TestConnect(string text);
        [OperationContract] string GetWXForAptICAO(string aptICAO, string userName, string password);
    }

    public class WXDataClient : ClientBase<IWXData>, IWXData
    {
        public WXDataClient(Binding binding, EndpointAddress remoteAddress) : base(binding, remoteAddress)
        {
        }

        public DataSet LoadWXForAllAptICAOsInAnArea(DataSet aptICAOs, string userName, string password) => Channel.LoadWXForAllAptICAOsInAnArea(aptICAOs, userName, password);
        public string TestConnect(string text) => Channel.TestConnect(text);
        public string GetWXForAptICAO(string aptICAO, string userName, string password) => Channel.GetWXForAptICAO(aptICAO, userName, password);

        /// <summary>
        /// Raised with the result or error of LoadWXForAllAptICAOsInAnAreaAsync; a handler added
        /// after completion misses it.
        /// </summary>
        public event EventHandler<LoadWXForAllAptICAOsInAnAreaCompletedEventArgs> LoadWXForAllAptICAOsInAnAreaCompleted;

        /// <summary>
        /// Hands AsyncServiceCall.Start this client's Endpoint and three lambdas: one runs the
        /// synchronous operation on a channel, one wraps the result and error in the event args,
        /// and one raises the event, where ?.Invoke does nothing when there are no subscribers.
        /// </summary>
        public void LoadWXForAllAptICAOsInAnAreaAsync(DataSet aptICAOs, string userName, string password)
            => AsyncServiceCall.Start<IWXData, DataSet, LoadWXForAllAptICAOsInAnAreaCompletedEventArgs>(Endpoint, c => c.LoadWXForAllAptICAOsInAnArea(aptICAOs, userName, password), (r, e) => new LoadWXForAllAptICAOsInAnAreaCompletedEventArgs(r, e), a => LoadWXForAllAptICAOsInAnAreaCompleted?.Invoke(this, a));
    }

    /// <summary>
    /// Forwards the result and error to the base and passes null as its third argument.
    /// </summary>
    public class LoadWXForAllAptICAOsInAnAreaCompletedEventArgs : ServiceCallCompletedEventArgs<DataSet> { public LoadWXForAllAptICAOsInAnAreaCompletedEventArgs(DataSet result, Exception error) : base(result, error, null) { } }
}
