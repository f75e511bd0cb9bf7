// Client proxy of the EROPS alternates service: named ETOPS/EROPS areas of an account, their
// airports and NOTAMs; each operation also as XxxAsync with its XxxCompleted event.
namespace SelnoTix.Foundation.ASWebServices.EROPSAltsSpecifierServiceReference
{
    using System;
    using System.Data;
    using System.ServiceModel;
    using System.ServiceModel.Channels;
    using SelnoTix.Foundation.ASWebServices.Services;

    /// <summary>
    /// The default SOAP action of each operation is built from this namespace, the interface name
    /// and the method name. Renaming any of them makes calls go to an action the service does not
    /// know.
    /// </summary>
    [ServiceContract(Namespace = "http://selnotix.aswebservices/eropsaltsspecifier")]
    public interface IEROPSAltsSpecifier
    {
        /// <summary>
        /// The DataSet reply arrives with its tables and schema. boForm_SpecifyApts is forwarded
        /// unchanged, and the client does not act on it.
        /// </summary>
        [OperationContract] DataSet GetEROPSAreaNamesFromDB(bool boForm_SpecifyApts, string userName, string password);
        /// <summary>
        /// Insert, Update and Delete return an int that the client passes back without checking it;
        /// a caller that needs success or failure must test that number itself.
        /// </summary>
        [OperationContract] int InsertAreaNameInDB(string areaName, string userName, string password);
        [OperationContract] int UpdateAreaNameInDB(string oldAreaName, string newAreaName, string userName, string password);
        [OperationContract] int DeleteAreaNameInDB(string areaName, string userName, string password);
        /// <summary>
        /// The airport codes travel as one delimited string that is neither split nor validated
        /// here, so the delimiter the caller uses must be the one the service parses.
        /// </summary>
        [OperationContract] int UpdateAreaNameAptsInDB(string areaName, string aptICAOsDelimited, string userName, string password);
        [OperationContract] string GetEROPSAreaAptICAOsFromDB(string areaName, string userName, string password);
        [OperationContract] DataSet LoadAreaAptsCodesAndNames(string aptICAOsDelimited, bool boForm_SpecifyApts, string userName, string password);
        [OperationContract] DataSet AptCodeValidationAndLookup(string aptICAOorIATA, string userName, string password);
        /// <summary>
        /// The whole aptICAOs DataSet is serialized into the request, so a large area makes a large
        /// message, and the binding's size limits apply to it.
        /// </summary>
        [OperationContract] DataSet LoadNOTAMsForAllAptICAOsInAnArea(DataSet aptICAOs, string userName, string password);
        /// <summary>
        /// TestConnect is the only operation that takes no userName and password.
        /// </summary>
        [OperationContract] string TestConnect(string text);
        /// <summary>
        /// LoadNOTAMsForAptICAO and TestConnect have only the blocking form; no Async method or
        /// Completed event exists for them.
        /// </summary>
        [OperationContract] string LoadNOTAMsForAptICAO(string aptICAO, string userName, string password);
    }

    /// <summary>
    /// Offers two ways to call: blocking methods that forward to Channel, and for nine of the
    /// eleven operations a fire-and-forget XxxAsync method that reports through the matching
    /// XxxCompleted event.
    /// </summary>
    public class EROPSAltsSpecifierClient : ClientBase<IEROPSAltsSpecifier>, IEROPSAltsSpecifier
    {
        public EROPSAltsSpecifierClient(Binding binding, EndpointAddress remoteAddress) : base(binding, remoteAddress)
        {
        }

        /// <summary>
        /// Each blocking method forwards its arguments to Channel unchanged and blocks until the
        /// reply or an exception arrives.
        /// </summary>
        public DataSet GetEROPSAreaNamesFromDB(bool boForm_SpecifyApts, string userName, string password) => Channel.GetEROPSAreaNamesFromDB(boForm_SpecifyApts, userName, password);
        public int InsertAreaNameInDB(string areaName, string userName, string password) => Channel.InsertAreaNameInDB(areaName, userName, password);
        public int UpdateAreaNameInDB(string oldAreaName, string newAreaName, string userName, string password) => Channel.UpdateAreaNameInDB(oldAreaName, newAreaName, userName, password);
        public int DeleteAreaNameInDB(string areaName, string userName, string password) => Channel.DeleteAreaNameInDB(areaName, userName, password);
        public int UpdateAreaNameAptsInDB(string areaName, string aptICAOsDelimited, string userName, string password) => Channel.UpdateAreaNameAptsInDB(areaName, aptICAOsDelimited, userName, password);
        public string GetEROPSAreaAptICAOsFromDB(string areaName, string userName, string password) => Channel.GetEROPSAreaAptICAOsFromDB(areaName, userName, password);
        public DataSet LoadAreaAptsCodesAndNames(string aptICAOsDelimited, bool boForm_SpecifyApts, string userName, string password) => Channel.LoadAreaAptsCodesAndNames(aptICAOsDelimited, boForm_SpecifyApts, userName, password);
        public DataSet AptCodeValidationAndLookup(string aptICAOorIATA, string userName, string password) => Channel.AptCodeValidationAndLookup(aptICAOorIATA, userName, password);
        public DataSet LoadNOTAMsForAllAptICAOsInAnArea(DataSet aptICAOs, string userName, string password) => Channel.LoadNOTAMsForAllAptICAOsInAnArea(aptICAOs, userName, password);
        public string TestConnect(string text) => Channel.TestConnect(text);
        public string LoadNOTAMsForAptICAO(string aptICAO, string userName, string password) => Channel.LoadNOTAMsForAptICAO(aptICAO, userName, password);

        /// <summary>
        /// Each event is raised only from the callback that the matching Async method hands to
        /// AsyncServiceCall.Start. The call uses ?.Invoke, so with no subscriber the result and any
        /// error are dropped silently. Subscribe before calling the Async method.
        /// </summary>
        public event EventHandler<GetEROPSAreaNamesFromDBCompletedEventArgs> GetEROPSAreaNamesFromDBCompleted;
        public event EventHandler<GetEROPSAreaAptICAOsFromDBCompletedEventArgs> GetEROPSAreaAptICAOsFromDBCompleted;
        public event EventHandler<LoadAreaAptsCodesAndNamesCompletedEventArgs> LoadAreaAptsCodesAndNamesCompleted;
        public event EventHandler<AptCodeValidationAndLookupCompletedEventArgs> AptCodeValidationAndLookupCompleted;
        public event EventHandler<LoadNOTAMsForAllAptICAOsInAnAreaCompletedEventArgs> LoadNOTAMsForAllAptICAOsInAnAreaCompleted;
        public event EventHandler<InsertAreaNameInDBCompletedEventArgs> InsertAreaNameInDBCompleted;
        public event EventHandler<UpdateAreaNameInDBCompletedEventArgs> UpdateAreaNameInDBCompleted;
        public event EventHandler<DeleteAreaNameInDBCompletedEventArgs> DeleteAreaNameInDBCompleted;
        public event EventHandler<UpdateAreaNameAptsInDBCompletedEventArgs> UpdateAreaNameAptsInDBCompleted;

        /// <summary>
        /// Returns at once and gives no result, so the event is the caller's only sign of the
        /// outcome. The lambdas capture the arguments when the method is called. Start receives
        /// this client's Endpoint rather than its Channel, and the operation runs on the
        /// IEROPSAltsSpecifier that Start passes to the first lambda. The result and the exception
        /// are then wrapped by the factory and raised as GetEROPSAreaNamesFromDBCompleted.
        /// </summary>
        public void GetEROPSAreaNamesFromDBAsync(bool boForm_SpecifyApts, string userName, string password)
            => AsyncServiceCall.Start<IEROPSAltsSpecifier, DataSet, GetEROPSAreaNamesFromDBCompletedEventArgs>(Endpoint, c => c.GetEROPSAreaNamesFromDB(boForm_SpecifyApts, userName, password), (r, e) => new GetEROPSAreaNamesFromDBCompletedEventArgs(r, e), a => GetEROPSAreaNamesFromDBCompleted?.Invoke(this, a));
        /// <summary>
        /// Same pattern as GetEROPSAreaNamesFromDBAsync, but the typed result is the string of
        /// airport codes and the event is GetEROPSAreaAptICAOsFromDBCompleted.
        /// </summary>
        public void GetEROPSAreaAptICAOsFromDBAsync(string areaName, string userName, string password)
            => AsyncServiceCall.Start<IEROPSAltsSpecifier, string, GetEROPSAreaAptICAOsFromDBCompletedEventArgs>(Endpoint, c => c.GetEROPSAreaAptICAOsFromDB(areaName, userName, password), (r, e) => new GetEROPSAreaAptICAOsFromDBCompletedEventArgs(r, e), a => GetEROPSAreaAptICAOsFromDBCompleted?.Invoke(this, a));
        /// <summary>
        /// Same pattern, with a DataSet result. All four arguments are captured, including the
        /// boolean flag.
        /// </summary>
        public void LoadAreaAptsCodesAndNamesAsync(string aptICAOsDelimited, bool boForm_SpecifyApts, string userName, string password)
            => AsyncServiceCall.Start<IEROPSAltsSpecifier, DataSet, LoadAreaAptsCodesAndNamesCompletedEventArgs>(Endpoint, c => c.LoadAreaAptsCodesAndNames(aptICAOsDelimited, boForm_SpecifyApts, userName, password), (r, e) => new LoadAreaAptsCodesAndNamesCompletedEventArgs(r, e), a => LoadAreaAptsCodesAndNamesCompleted?.Invoke(this, a));
        /// <summary>
        /// Same pattern, with a DataSet result raised through AptCodeValidationAndLookupCompleted.
        /// </summary>
        public void AptCodeValidationAndLookupAsync(string aptICAOorIATA, string userName, string password)
            => AsyncServiceCall.Start<IEROPSAltsSpecifier, DataSet, AptCodeValidationAndLookupCompletedEventArgs>(Endpoint, c => c.AptCodeValidationAndLookup(aptICAOorIATA, userName, password), (r, e) => new AptCodeValidationAndLookupCompletedEventArgs(r, e), a => AptCodeValidationAndLookupCompleted?.Invoke(this, a));
        /// <summary>
        /// The DataSet argument is captured by reference, so changing it after this call returns
        /// but before Start runs the call can change what is sent.
        /// </summary>
        public void LoadNOTAMsForAllAptICAOsInAnAreaAsync(DataSet aptICAOs, string userName, string password)
            => AsyncServiceCall.Start<IEROPSAltsSpecifier, DataSet, LoadNOTAMsForAllAptICAOsInAnAreaCompletedEventArgs>(Endpoint, c => c.LoadNOTAMsForAllAptICAOsInAnArea(aptICAOs, userName, password), (r, e) => new LoadNOTAMsForAllAptICAOsInAnAreaCompletedEventArgs(r, e), a => LoadNOTAMsForAllAptICAOsInAnAreaCompleted?.Invoke(this, a));
        /// <summary>
        /// The int from the insert reaches handlers through InsertAreaNameInDBCompleted. A handler
        /// must look at the exception before trusting that number.
        /// </summary>
        public void InsertAreaNameInDBAsync(string areaName, string userName, string password)
            => AsyncServiceCall.Start<IEROPSAltsSpecifier, int, InsertAreaNameInDBCompletedEventArgs>(Endpoint, c => c.InsertAreaNameInDB(areaName, userName, password), (r, e) => new InsertAreaNameInDBCompletedEventArgs(r, e), a => InsertAreaNameInDBCompleted?.Invoke(this, a));
        /// <summary>
        /// Same int pattern as the insert; oldAreaName and newAreaName keep this order all the way
        /// to the service.
        /// </summary>
        public void UpdateAreaNameInDBAsync(string oldAreaName, string newAreaName, string userName, string password)
            => AsyncServiceCall.Start<IEROPSAltsSpecifier, int, UpdateAreaNameInDBCompletedEventArgs>(Endpoint, c => c.UpdateAreaNameInDB(oldAreaName, newAreaName, userName, password), (r, e) => new UpdateAreaNameInDBCompletedEventArgs(r, e), a => UpdateAreaNameInDBCompleted?.Invoke(this, a));
        /// <summary>
        /// Same int pattern as the insert, raised through DeleteAreaNameInDBCompleted.
        /// </summary>
        public void DeleteAreaNameInDBAsync(string areaName, string userName, string password)
            => AsyncServiceCall.Start<IEROPSAltsSpecifier, int, DeleteAreaNameInDBCompletedEventArgs>(Endpoint, c => c.DeleteAreaNameInDB(areaName, userName, password), (r, e) => new DeleteAreaNameInDBCompletedEventArgs(r, e), a => DeleteAreaNameInDBCompleted?.Invoke(this, a));
        /// <summary>
        /// Same int pattern as the insert; the delimited codes string is captured and sent
        /// unchanged.
        /// </summary>
        public void UpdateAreaNameAptsInDBAsync(string areaName, string aptICAOsDelimited, string userName, string password)
            => AsyncServiceCall.Start<IEROPSAltsSpecifier, int, UpdateAreaNameAptsInDBCompletedEventArgs>(Endpoint, c => c.UpdateAreaNameAptsInDB(areaName, aptICAOsDelimited, userName, password), (r, e) => new UpdateAreaNameAptsInDBCompletedEventArgs(r, e), a => UpdateAreaNameAptsInDBCompleted?.Invoke(this, a));
    }

    /// <summary>
    /// Each args class only fixes the result type and passes null as the base's third argument, so
    /// each event hands its handler a typed result next to the exception.
    /// </summary>
    public class GetEROPSAreaNamesFromDBCompletedEventArgs : ServiceCallCompletedEventArgs<DataSet> { public GetEROPSAreaNamesFromDBCompletedEventArgs(DataSet result, Exception error) : base(result, error, null) { } }
    public class GetEROPSAreaAptICAOsFromDBCompletedEventArgs : ServiceCallCompletedEventArgs<string> { public GetEROPSAreaAptICAOsFromDBCompletedEventArgs(string result, Exception error) : base(result, error, null) { } }
    public class LoadAreaAptsCodesAndNamesCompletedEventArgs : ServiceCallCompletedEventArgs<DataSet> { public LoadAreaAptsCodesAndNamesCompletedEventArgs(DataSet result, Exception error) : base(result, error, null) { } }
    public class AptCodeValidationAndLookupCompletedEventArgs : ServiceCallCompletedEventArgs<DataSet> { public AptCodeValidationAndLookupCompletedEventArgs(DataSet result, Exception error) : base(result, error, null) { } }
    public class LoadNOTAMsForAllAptICAOsInAnAreaCompletedEventArgs : ServiceCallCompletedEventArgs<DataSet> { public LoadNOTAMsForAllAptICAOsInAnAreaCompletedEventArgs(DataSet result, Exception error) : base(result, error, null) { } }
    /// <summary>
    /// The four int-result args classes differ only in name, which keeps handlers for insert,
    /// update, rename and delete apart by type.
    /// </summary>
    public class InsertAreaNameInDBCompletedEventArgs : ServiceCallCompletedEventArgs<int> { public InsertAreaNameInDBCompletedEventArgs(int result, Exception error) : base(result, error, null) { } }
    public class UpdateAreaNameInDBCompletedEventArgs : ServiceCallCompletedEventArgs<int> { public UpdateAreaNameInDBCompletedEventArgs(int result, Exception error) : base(result, error, null) { } }
    public class DeleteAreaNameInDBCompletedEventArgs : ServiceCallCompletedEventArgs<int> { public DeleteAreaNameInDBCompletedEventArgs(int result, Exception error) : base(result, error, null) { } }
    public class UpdateAreaNameAptsInDBCompletedEventArgs : ServiceCallCompletedEventArgs<int> { public UpdateAreaNameAptsInDBCompletedEventArgs(int result, Exception error) : base(result, error, null) { } }
}
