/*
 * Declares one argument-free read that yields airports from the navigation database, as opposed to
 * the file-row entities the other adapter contracts return.
 */
using SelnoTix.Domain.ASFlight.Entity.FlightLog;
using SelnoTix.Domain.ASFlight.Entity.StandardAlternate;
using SelnoTix.Domain.ASFlight.Exceptions;
using SelnoTix.Domain.ASFlight.FlightCalculation;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Domain.ASInterfaces.AdapterInterfaces;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASMediator.Managers;
using SelnoTix.Domain.DataReloadStrategies;
using SelnoTix.Utility.ASErrorHandling;
using Microsoft.VisualBasic.FileIO;
using Newtonsoft.Json;
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;
using System.Text;
using System.Threading;

namespace SelnoTix.Domain.ASFlight.Mediator.Adapters
{
    /// <summary>
    /// Source of the available adequate airports that the manager reads (implemented by Adapters).
    /// </summary>
    public interface IMAvailableAdequateAirportTextFileAdapter
    {
        /// <summary>
        /// The return type is written as NavigationDatabase.Interfaces.IAirport, a partly qualified
        /// name resolved through the enclosing SelnoTix namespaces, since no using directive in
        /// this file imports a namespace declaring IAirport.
        /// </summary>
        IEnumerable<NavigationDatabase.Interfaces.IAirport> GetAvailableAdequateAirports();
    }
}
