/*
 * Caches flight-plan validation results and calls the validation service only for inputs not seen
 * within the shelf life. Under _syncLock, RequestNMValidationResult prunes expired entries and
 * builds a record with NMValidationDataHelper. It then looks for an earlier record with the same
 * request hash and either returns that record's output, or calls INMValidationCaller, converts the
 * reply, stamps CompleteTime and stores the record. A failed service call returns a not-valid
 * result that is not cached. Running totals of requests, reuses and elapsed time feed the debug
 * log lines.
 */
using SelnoTix.Domain.ServiceInterfaces.Entity;
using SelnoTix.Domain.ASFlight.Entity.FlightValidation;
using SelnoTix.Domain.ASFlight.NMValidationHandling.Interfaces;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Foundation.ASWebServices.FlightPlanValidationAndRouteAssistanceServiceReference;
using SelnoTix.Foundation.ASWebServices.Helpers;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Utility.ASErrorHandling;
using ASInterfaces.UserInterfaces;
using System;
using System.Collections.Generic;
using System.Linq;

namespace SelnoTix.Domain.ASFlight.NMValidationHandling
{
    public class NMValidationManager : INMValidationManager
    {
        /// <summary>
        /// Holds the records that completed within the shelf life; RequestNMValidationResult reads
        /// and changes it inside the lock.
        /// </summary>
        private List<INMValidation> _previousValidations;
        private int _millisecondsShelfLife;
        private INMValidationCaller _caller;

        private int _requestCount;
        private int _reuseCount;
        private double _summedTime;
        private object _syncLock = new object();

        public NMValidationManager(INMValidationCaller caller, int shelflifeMilliseconds)
        {
            _caller = caller;
            _millisecondsShelfLife = shelflifeMilliseconds;

            _previousValidations = new List<INMValidation>();
        }

        public EFlightValidationResult RequestNMValidationResult(EDTOFlightLog input)
        {
            _requestCount++;

            lock (_syncLock)
            {
                // Example: with a 60 000 ms shelf life, a record completed 61 seconds ago is
                // dropped before the lookup, so an identical request goes to the service again.
                RemoveAllPreviousRequestsExceedingShelflife(_millisecondsShelfLife);

                var dataHelper = new NMValidationDataHelper();
                var currentValidation = dataHelper.CreateNMValidationObject(input);

                // A hit needs a stored output, and records are added only after their output has
                // been set.
                var previousValidation = FindMatchInPrevious(currentValidation, _previousValidations);

                if (previousValidation?.Output != null)
                {
                    _reuseCount++;

                    var duration = (DateTime.Now - currentValidation.BeginTime).TotalMilliseconds;
                    _summedTime += duration;

                    ASLogManager.Instance.GetLogger(GetType()).Debug($"PPS-4311 NMValidation #{_requestCount} REUSED! duration:{(int)duration} total duration:{(int)_summedTime} total reuses:{_reuseCount}");

                    return previousValidation.Output;
                }

                clsFlightPlanValidationReply nmOutput;
                try
                {
                    nmOutput = _caller.CallForValidation(currentValidation?.Input);
                }
                catch (Exception e)
                {
                    ASLogManager.Instance.GetLogger(GetType())
                        .Warning("FP-1995 NMValidation failed", e);
                    return new EFlightValidationResult()
                    {
                        IsNMValid = false,
                        NMValidationError = "Unable to validate flight"
                    };
                }

                currentValidation.Output = dataHelper.ConvertResponseToOutput(nmOutput);

                currentValidation.CompleteTime = DateTime.Now;
                // If ConvertResponseToOutput throws, the exception propagates to the caller and no
                // record is stored.
                _previousValidations.Add(currentValidation);

                var durationPerformed = (DateTime.Now - currentValidation.BeginTime).TotalMilliseconds;
                _summedTime += durationPerformed;

                ASLogManager.Instance.GetLogger(GetType()).Debug($"PPS-4311 NMValidation #{_requestCount} PERFORMED! duration:{(int)durationPerformed} total duration:{(int)_summedTime} total reuses:{_reuseCount}");

                return currentValidation.Output;
            }
        }

        /// <summary>
        /// Compares SanitizedRequestHashCode alone and returns the first record that matches, or
        /// null when none does.
        /// </summary>
        public INMValidation FindMatchInPrevious(INMValidation validation, List<INMValidation> previousValidations)
        {
            return previousValidations.FirstOrDefault(x => x.SanitizedRequestHashCode == validation.SanitizedRequestHashCode);
        }

        public int RemoveAllPreviousRequestsExceedingShelflife(int shelflifeMilliseconds)
        {
            var numberRemoved = 0;
            var expiryTime = DateTime.Now.AddMilliseconds(-_millisecondsShelfLife);

            if (_previousValidations.Any(x => x.CompleteTime < expiryTime))
            {
                // ToArray takes a snapshot of the expired records, so the list can be changed
                // while they are removed; the number removed is returned.
                foreach (var validation in _previousValidations.Where(x => x.CompleteTime < expiryTime).ToArray())
                {
                    if (_previousValidations.Remove(validation))
                    {
                        numberRemoved++;
                    }
                }
            }

            return numberRemoved;
        }

        /// <summary>
        /// Creates a new service-reference helper on each call and returns the flight log it builds
        /// from these arguments.
        /// </summary>
        public EDTOFlightLog CreateEDTOFlightLog(IUser user, IEAircraft aircraft, IEFlightRules flightRules, IEATCTypeOfFlight typeOfFlight, int cruiseSpeed, IAirport departureAirport, IAirport destinationAirport, DateTime departureTime, int flightLevel, string atcRoute, int distanceInNauticalMiles, double flighTimeInMinutes)
        {
            var helper = new FlightPlanValidationAndRouteAssistanceServiceReferenceHelper();

            return helper.CreateEDTOFlightLog(user, aircraft, flightRules, typeOfFlight, cruiseSpeed, departureAirport, destinationAirport, departureTime, flightLevel, atcRoute, distanceInNauticalMiles, flighTimeInMinutes);
        }
    }
}
