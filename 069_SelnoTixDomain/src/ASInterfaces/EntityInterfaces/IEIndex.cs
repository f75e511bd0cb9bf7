/*
 * Holds index parameters for a set of aircraft types and a tail number: a weight unit, a reference
 * point, a divisor and an added constant.
 */
using System.Collections.Generic;

namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
    public interface IEIndex
    {
        IEnumerable<string> TypeOfAircrafts { get; set; }

        string TailNumber { get; set; }

        string WeightUnit { get; set; }

        double ReferencePoint { get; set; }

        double DividedBy { get; set; }

        double Add { get; set; }
    }
}
