/*
 * Declares a named, dated collection of agenda flight items that can be compared with other
 * agendas and is identified by a string key.
 */
using SelnoTix.NavigationDatabase.Interfaces;
using System;
using System.Collections.ObjectModel;

namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
    public interface IEFlightAgenda : IEquatable<IEFlightAgenda>, Identifiable<string>
    {
        /// <summary>
        /// An ObservableCollection lets subscribers see flights being added and removed.
        /// </summary>
        ObservableCollection<IEFlightAgendaItem> Flights { get; set; }
        string Name { get; set; }
        DateTime CreatedDate { get; set; }
    }
}
