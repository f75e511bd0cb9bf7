// Client proxy of the EROPS alternates service: named ETOPS/EROPS areas of an account and their
// airports.
namespace SelnoTix.Foundation.ASWebServices.EROPSAltsSpecifierServiceReference
{
    using System.Data;
    using System.ServiceModel;
    using System.ServiceModel.Channels;

    [ServiceContract(Namespace = "http://selnotix.aswebservices/eropsaltsspecifier")]
    public interface IEROPSAltsSpecifier
    {
        [OperationContract] DataSet GetEROPSAreaNamesFromDB(bool boForm_SpecifyApts, string userName, string password);
        [OperationContract] void InsertAreaNameInDB(string areaName, string userName, string password);
        [OperationContract] void UpdateAreaNameInDB(string oldAreaName, string newAreaName, string userName, string password);
        [OperationContract] void DeleteAreaNameInDB(string areaName, string userName, string password);
        [OperationContract] void UpdateAreaNameAptsInDB(string areaName, string aptICAOsDelimited, string userName, string password);
        [OperationContract] string GetEROPSAreaAptICAOsFromDB(string areaName, string userName, string password);
        [OperationContract] DataSet LoadAreaAptsCodesAndNames(string aptICAOsDelimited, bool boForm_SpecifyApts, string userName, string password);
    }

    public class EROPSAltsSpecifierClient : ClientBase<IEROPSAltsSpecifier>, IEROPSAltsSpecifier
    {
        public EROPSAltsSpecifierClient(Binding binding, EndpointAddress remoteAddress) : base(binding, remoteAddress)
        {
        }

        public DataSet GetEROPSAreaNamesFromDB(bool boForm_SpecifyApts, string userName, string password) => Channel.GetEROPSAreaNamesFromDB(boForm_SpecifyApts, userName, password);
        public void InsertAreaNameInDB(string areaName, string userName, string password) => Channel.InsertAreaNameInDB(areaName, userName, password);
        public void UpdateAreaNameInDB(string oldAreaName, string newAreaName, string userName, string password) => Channel.UpdateAreaNameInDB(oldAreaName, newAreaName, userName, password);
        public void DeleteAreaNameInDB(string areaName, string userName, string password) => Channel.DeleteAreaNameInDB(areaName, userName, password);
        public void UpdateAreaNameAptsInDB(string areaName, string aptICAOsDelimited, string userName, string password) => Channel.UpdateAreaNameAptsInDB(areaName, aptICAOsDelimited, userName, password);
        public string GetEROPSAreaAptICAOsFromDB(string areaName, string userName, string password) => Channel.GetEROPSAreaAptICAOsFromDB(areaName, userName, password);
        public DataSet LoadAreaAptsCodesAndNames(string aptICAOsDelimited, bool boForm_SpecifyApts, string userName, string password) => Channel.LoadAreaAptsCodesAndNames(aptICAOsDelimited, boForm_SpecifyApts, userName, password);
    }
}
