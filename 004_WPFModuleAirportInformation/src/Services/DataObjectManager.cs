/*
 * Converts airport data between three shapes: the provider object filled by the data-access layer,
 * the airport information object with observable runway and contact collections, and the XML
 * element kept in the additional-info file. Contacts and details are mapped field by field. A
 * contact's Phone becomes Telephone and Mobile becomes Data1, so a round trip keeps the mobile
 * number in Data1. Objects built here get SetReadyForDirt called only after all their values,
 * nested collections included, are assigned.
 */
using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;
using WPFModule.AirportInformation.Services.DataAccess;

namespace WPFModule.AirportInformation.Services
{
    class DataObjectManager : IDataObjectManager
    {
        /// <summary>
        /// Runways and contacts are copied into new lists, and a null collection stays null. Data2
        /// to Data4 stay unset because a contact has no fields for them.
        /// </summary>
        public IDataProviderData ConvertToProviderData(IAirportInformationData input)
        {
            var output = new DataProviderData()
            {
                ICAO = input.ICAO,
                IATA = input.IATA,
                Name = input.Name,
                Latitude = input.Latitude,
                Longitude = input.Longitude,
                Elevation = input.Elevation,
                RunwayLength = input.RunwayLength,
                Var = input.Var,
                Remarks = input.Remarks,
                PCN = input.PCN,
                FireCat = input.FireCat,
                FormatedLatitude = input.FormatedLatitude,
                FormatedLongitude = input.FormatedLongitude,
                Runways = input.Runways?.Select(x => new RunwayData() { Name = x.Name, Length = x.Length }).ToList(),
                Details = input.Contacts?.Select(x => new DetailsData()
                {
                    Header = x.Header,
                    Name = x.Name,
                    Telephone = x.Phone,
                    Fax = x.Fax,
                    Data1 = x.Mobile,
                    Email = x.Email,
                    Remarks = x.Remarks

                }).ToList()
            };

            return output;
        }

        /// <summary>
        /// Null in, null out. Otherwise it delegates to CreateAirportInformationData, passing
        /// Details as the contacts.
        /// </summary>
        public IAirportInformationData ConvertToAirportInformationData(IDataProviderData input)
        {
            if (input == null)
                return null;

            return CreateAirportInformationData(input.ICAO, input.IATA, input.Name, input.Latitude, input.Longitude, input.Elevation, input.RunwayLength, input.Var,
                input.PCN, input.FireCat, input.Remarks, input.Runways, input.Details, input.FormatedLatitude, input.FormatedLongitude);

        }

        /// <summary>
        /// Writes only ICAO, Remarks and Details, using the element names that AddDataFromXML reads
        /// and the clsAirportInfo/ICAO pair that SaveXMLToDataFile matches. A null value becomes an
        /// empty element, which reads back as an empty string rather than null.
        /// </summary>
        public XElement ConvertToXElement(IDataProviderData input)
        {
            var icaoXML = new XElement("ICAO", input.ICAO);
            var remarksXML = new XElement("Remarks", input.Remarks);
            var detailsXML = new XElement("Details");
            foreach (var c in input.Details)
            {
                var xelement = new XElement("clsAirportDetail");
                xelement.Add(new XElement("HeaderText", c.Header));
                xelement.Add(new XElement("Name", c.Name));
                xelement.Add(new XElement("Telephone", c.Telephone));
                xelement.Add(new XElement("Fax", c.Fax));
                xelement.Add(new XElement("Email", c.Email));
                xelement.Add(new XElement("Remarks", c.Remarks));
                xelement.Add(new XElement("Data1", c.Data1));
                xelement.Add(new XElement("Data2", c.Data2));
                xelement.Add(new XElement("Data3", c.Data3));
                xelement.Add(new XElement("Data4", c.Data4));

                detailsXML.Add(xelement);
            }

            var output = new XElement("clsAirportInfo");
            output.Add(icaoXML);
            output.Add(remarksXML);
            output.Add(detailsXML);
            return output;
        }

        #region Methods which create objects
        public IContact CreateContact(string header, string name, string phone, string mobile, string fax, string email, string remarks)
        {
            var cont = new Contact()
            {
                Header = header,
                Name = name,
                Phone = phone,
                Mobile = mobile,
                Fax = fax,
                Email = email,
                Remarks = remarks
            };
            cont.SetReadyForDirt();
            return cont;
        }

        /// <summary>
        /// Every field is null, but the call still goes through the full overload, so
        /// SetReadyForDirt is applied.
        /// </summary>
        public IContact CreateContact() => CreateContact(null, null, null, null, null, null, null);

        public IAirportInformationData CreateAirportInformationData(string icao, string iata, string name,
            double? latitude, double? longitude, string elevation, string runwayLength, string var, string pcn, string fireCat, string remarks,
            IEnumerable<IRunwayData> runways, IEnumerable<IDetailsData> contacts, string formatedLatitude, string formatedLongitude)
        {
            var ade = new AirportInformationData()
            {
                ICAO = icao,
                IATA = iata,
                Name = name,
                Latitude = latitude,
                Longitude = longitude,
                Elevation = elevation,
                RunwayLength = runwayLength,
                Var = var,
                PCN = pcn,
                FireCat = fireCat,
                Remarks = remarks,
                FormatedLatitude = formatedLatitude,
                FormatedLongitude = formatedLongitude
            };

            // A null runways or contacts argument leaves that collection as AirportInformationData
            // sets it up.
            if (runways != null)
            {
                List<Runway> ruw = new List<Runway>();
                foreach (var r in runways)
                {
                    var run = new Runway() { Name = r.Name, Length = r.Length };
                    ruw.Add(run);
                }
                ade.Runways = new System.Collections.ObjectModel.ObservableCollection<Runway>(ruw);
            }

            if (contacts != null)
            {
                List<Contact> conts = new List<Contact>();
                foreach (var c in contacts)
                {
                    // Each contact goes through CreateContact, so Data1 becomes Mobile and every
                    // contact gets its own SetReadyForDirt call. The cast relies on CreateContact
                    // returning a Contact.
                    var con = (Contact)CreateContact(c.Header, c.Name, c.Telephone, c.Data1, c.Fax, c.Email, c.Remarks);
                    conts.Add(con);
                }
                ade.Contacts = new System.Collections.ObjectModel.ObservableCollection<Contact>(conts);
            }
            ade.SetReadyForDirt();
            return ade;
        }

        #endregion
    }
}
