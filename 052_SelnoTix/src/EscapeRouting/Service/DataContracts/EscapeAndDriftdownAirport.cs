/*
 * Data contract for an airport offered for escape or drift-down: the airport, whether it is
 * preferred, its Applicability, and a TimeException list of DateTime pairs.
 */
using SelnoTix.Domain.ServiceInterfaces.Entity;
using System;
using System.Collections.Generic;
using System.Runtime.Serialization;
using System.ServiceModel;

namespace SelnoTix.EscapeRouting.Service.DataContracts
{
    [DataContract(Namespace = "SelnoTix.EscapeRouting.Service.DataContracts")]
    public class EscapeAndDriftdownAirport
    {
        [DataMember]
        public bool Preferred { get; set; }

        [DataMember]
        public EDTOAirport Airport { get; set; }

        [DataMember]
        public Applicability Applicability { get; set; }
        [DataMember]
        public IList<Tuple<DateTime, DateTime>> TimeException { get; set; }
	}
}
