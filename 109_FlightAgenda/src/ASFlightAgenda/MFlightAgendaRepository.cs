/*
 * Repository and XML adapter of the flight agendas. The adapter re-reads FlightAgenda.xml on every
 * call and rewrites the whole file on each save. The repository's Save writes through the adapter
 * first, then updates its in-memory data under the agenda's name. Agendas are keyed by Name, so
 * saving replaces any stored agenda with the same name.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Xml.Linq;
using ASFlightAgenda.Entity;
using SelnoTix.Domain.ASInterfaces.AdapterInterfaces;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.Manager_interfaces;
using SelnoTix.Domain.ASMediator;

namespace ASFlightAgenda.Mediator
{
    /// <summary>The account's flight agendas by name; Save stores one and keeps it in the repository.</summary>
    public class MFlightAgendaRepository : MGenericRepository<string, IEFlightAgenda>, IMFlightAgendaRepository
    {
        public MFlightAgendaRepository(IMGenericAdapter<string, IEFlightAgenda> adapter) : base(adapter)
        {
        }

        public void Save(IEFlightAgenda flightAgenda)
        {
            ((IMFlightAgendaAdapter)adapter).Save(flightAgenda);
            // This runs only after the adapter write returns, so a failed write leaves the cached
            // entry unchanged. The indexer adds a new entry or replaces an existing one.
            data[flightAgenda.GetIdentifier()] = flightAgenda;
        }
    }

    /// <summary>
    /// The agendas in FlightAgenda.xml of a folder, one FlightAgenda element each with a Flight element per item.
    /// With no file yet, the folder holds one empty agenda named "", the one the module opens.
    /// </summary>
    public class MFlightAgendaXmlAdapter : IMFlightAgendaAdapter
    {
        private readonly string m_FileName;

        public MFlightAgendaXmlAdapter(string directoryPath)
        {
            m_FileName = Path.Combine(directoryPath, "FlightAgenda.xml");
        }

        public IEnumerable<IEFlightAgenda> GetAllData()
        {
            if (!File.Exists(m_FileName))
                return new IEFlightAgenda[] { new EFlightAgenda() };
            // The casts come from XAttribute. String casts give null for a missing attribute, but
            // the int, DateTime and TimeSpan casts throw on one. ToList reads the file once and
            // detaches the result from it.
            return XDocument.Load(m_FileName).Root.Elements("FlightAgenda").Select(a => (IEFlightAgenda)new EFlightAgenda
            {
                Name = (string)a.Attribute("Name"),
                CreatedDate = (DateTime)a.Attribute("CreatedDate"),
                Flights = new System.Collections.ObjectModel.ObservableCollection<IEFlightAgendaItem>(a.Elements("Flight").Select(f => new EFlightAgendaItem
                {
                    Id = (int)f.Attribute("Id"), FlightNumber = (string)f.Attribute("FlightNumber"), Std = (TimeSpan)f.Attribute("Std"), Sta = (TimeSpan)f.Attribute("Sta"),
                    Days = (string)f.Attribute("Days"), FromDate = (DateTime)f.Attribute("FromDate"), ToDate = (DateTime)f.Attribute("ToDate"),
                    DepartureAirport = (string)f.Attribute("DepartureAirport"), ArrivalAirport = (string)f.Attribute("ArrivalAirport"),
                    Aircraft = (string)f.Attribute("Aircraft"), Pic = (string)f.Attribute("Pic"), Route = (string)f.Attribute("Route")
                }))
            }).ToList();
        }

        public IEFlightAgenda GetData(string identifier)
        {
            // Loads every agenda from the file for a single lookup, and returns null when no name
            // matches.
            return GetAllData().FirstOrDefault(a => a.GetIdentifier() == identifier);
        }

        /// <summary>Writes the agenda in place of the stored one of its name, the others kept.</summary>
        public void Save(IEFlightAgenda flightAgenda)
        {
            // The file is read here, before anything is written. Agendas with the saved name are
            // dropped and the new one is appended last. With no file, the default empty agenda is
            // kept unless the saved agenda shares its name, so both are written.
            var agendas = GetAllData().Where(a => a.Name != flightAgenda.Name).Concat(new[] { flightAgenda });
            // Creates the folder when it is missing, so the first save in a new account does not
            // fail.
            Directory.CreateDirectory(Path.GetDirectoryName(m_FileName));
            // Null strings are written as empty attributes, so they read back as empty, not null.
            // Dates and TimeSpans are written in XmlConvert form, which the casts in GetAllData
            // parse back.
            new XDocument(new XElement("FlightAgendas", agendas.Select(a => new XElement("FlightAgenda",
                new XAttribute("Name", a.Name ?? ""), new XAttribute("CreatedDate", a.CreatedDate),
                a.Flights.Select(f => new XElement("Flight",
                    new XAttribute("Id", f.Id), new XAttribute("FlightNumber", f.FlightNumber ?? ""), new XAttribute("Std", f.Std), new XAttribute("Sta", f.Sta),
                    new XAttribute("Days", f.Days ?? ""), new XAttribute("FromDate", f.FromDate), new XAttribute("ToDate", f.ToDate),
                    new XAttribute("DepartureAirport", f.DepartureAirport ?? ""), new XAttribute("ArrivalAirport", f.ArrivalAirport ?? ""),
                    new XAttribute("Aircraft", f.Aircraft ?? ""), new XAttribute("Pic", f.Pic ?? ""), new XAttribute("Route", f.Route ?? "")))))))
                .Save(m_FileName);
        }

        /// <summary>
        /// Left empty: the adapter keeps no state beyond its file name.
        /// </summary>
        public void Clean()
        {
        }
    }
}
