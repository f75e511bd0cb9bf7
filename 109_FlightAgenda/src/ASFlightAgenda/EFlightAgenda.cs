/*
 * Entity of a named flight agenda: an observable collection of recurring flights, a name and a UTC
 * creation time. GetIdentifier keys it by name only, while Equals compares both the name and the
 * creation time.
 */
using System;
using System.Collections.ObjectModel;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;

namespace ASFlightAgenda.Entity
{
    /// <summary>A named agenda: the recurring flights that the module shows, saves and expands.</summary>
    public class EFlightAgenda : IEFlightAgenda
    {
        public ObservableCollection<IEFlightAgendaItem> Flights { get; set; } = new ObservableCollection<IEFlightAgendaItem>();
        public string Name { get; set; } = "";
        public DateTime CreatedDate { get; set; } = DateTime.UtcNow;

        public string GetIdentifier() => Name;

        /// <summary>
        /// Two agendas that share a name but differ in CreatedDate give the same identifier yet are
        /// not equal.
        /// </summary>
        public bool Equals(IEFlightAgenda other) => other != null && other.Name == Name && other.CreatedDate == CreatedDate;
    }
}
