/*
 * Maps ISA points, each a temperature deviation with a flight level, to the maximum mass allowed
 * there. ISAPointSet must be assigned first: it rebuilds the map with one entry per point, all set
 * to null, and the other methods use that map. AddWeightLimit then fills in limits only for points
 * that already exist. MaxFlightLevel scans the points for one deviation and returns the highest
 * level whose limit is at least the given weight. GetTheoreticalMaxFlightLevel calls it with the
 * mass from ASMass.Create() at deviation 0.
 */
using SelnoTix.Utility.ASUnits;
using System;
using System.Collections.Generic;
using SelnoTix.Utility.ASUnits.Pressure;
using SelnoTix.Domain.Aircraft.Ressources;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using YAXLib;
using SelnoTix.Utility.ASUnits.ASMass;

namespace SelnoTix.Domain.Aircraft
{

    [YAXSerializableType(FieldsToSerialize = YAXSerializationFields.AllFields)]
    public class EWeightLimitationList : IEWeightLimitationList
    {
        #region Fields

        /// <summary>
        /// The parameterless constructor leaves this field and weightLimitData null. Calling
        /// HasData, AddWeightLimit or MaxFlightLevel before ISAPointSet is assigned therefore
        /// throws.
        /// </summary>
        private ISAPointSet isaPointSet;

        private Dictionary<ASISAPoint, ASMass> weightLimitData;
        #endregion

        #region Properties

        [YAXDontSerialize]
        public ISAPointSet ISAPointSet
        {
            get
            {
                return isaPointSet;
            }
            set
            {
                // A null point set throws an ASAircraftException, and the existing data is left
                // unchanged.
                if (value == null)
                {
                    throw new ASAircraftException();
                }

                // Assigning a new point set discards every limit added before it.
                weightLimitData = new Dictionary<ASISAPoint, ASMass>();
                foreach (ASISAPoint point in value.CreateISAPointList())
                {
                    // Dictionary.Add throws ArgumentException if the list yields the same point
                    // twice.
                    weightLimitData.Add(point, null);
                }

                isaPointSet = value;
            }
        }
        #endregion

        #region Constructor
        // This is reference for Serializer. Don't remove
        public EWeightLimitationList()
        {
        }
        #endregion

        #region Methods

        public bool HasData(ASISAPoint p)
        {
            return weightLimitData.ContainsKey(p);
        }
        public void AddWeightLimit(ASISAPoint point, ASMass weightLimit)
        {

            // A null point or a null limit is rejected, so limits added through this method are
            // never null.
            if (point == null || weightLimit == null)
            {
                throw new ASAircraftException();
            }


            // Only points from the current ISAPointSet are accepted. An unknown point throws a
            // constraint exception whose message names the point.
            if (!weightLimitData.ContainsKey(point))
            {
                string errorString = string.Format(StringRessource.ERR_ISAPOINT_DOES_NOT_EXIST, point);
                throw new ASAircraftConstraintException(SeverityLevel.Error, errorString, new ArgumentException(), this);
            }

            // Removing and then adding overwrites any limit stored earlier for the point.
            weightLimitData.Remove(point);
            weightLimitData.Add(point, weightLimit);
        }

        /// <summary>
        /// Returns the highest flight level for the given weight and temperature deriviation. 
        /// </summary>
        /// <param name="weight"></param>
        /// <param name="isaDerriviation"></param>
        /// <returns></returns>
        public ASFlightLevel MaxFlightLevel(ASMass weight, int isaDerriviation = 0)
        {
            if(weight == null)
            {
                throw new ASAircraftException(new ArgumentNullException(), SeverityLevel.Error);
            }

            // A deviation that the point set does not contain throws an ASAircraftException
            // wrapping ArgumentOutOfRangeException.
            if(isaPointSet.ContainsDeriviation(isaDerriviation))
            { 
                ASFlightLevel maxFlightLevel = new ASMetricFlightLevel();
                foreach (var point in weightLimitData.Keys) 
                { 
                    // Example at deviation 0: points at levels 300, 350 and 390 with limits of 60,
                    // 55 and 50 tonnes. For a weight of 54 tonnes, only 300 and 350 qualify, so
                    // the result is 350.
                    if (point.TemperatureDeriviation == isaDerriviation && 
                        point.FlightLevel.Level >= maxFlightLevel.Level && 
                        weightLimitData[point] >= weight)
                    {
                        // Only the level number is copied into the new object, so the result is
                        // never one of the stored points' own flight level objects.
                        maxFlightLevel.Level = point.FlightLevel.Level;
                    }
                }
                // If no point qualifies, the result keeps the level that a new ASMetricFlightLevel
                // starts with.
                return maxFlightLevel;
            }

            throw new ASAircraftException(new ArgumentOutOfRangeException(), SeverityLevel.Error);
        }

        public ASMass GetWeightLimit(ASISAPoint point)
        {
            // The indexer throws KeyNotFoundException for a point outside the set. It returns null
            // for a point in the set that has no limit yet.
            return weightLimitData[point];
        }

        public ISet<ASMass> GetMasses()
        {
            // Collects the distinct masses by ASMass equality. Null appears when some point in the
            // set still has no limit.
            ISet<ASMass> masses = new HashSet<ASMass>();
            foreach (ASMass value in weightLimitData.Values)
            {
                if (!masses.Contains(value))
                {
                    masses.Add(value);
                }
            }

            return masses;
        }

        /// <summary>
        /// Gets the fl which is the highest possible ever for this WeightLimitationList.
        /// 
        /// Do not use for finding the flightlevel where an altitude burn is occurring
        /// </summary>
        /// <returns></returns>
        public ASFlightLevel GetTheoreticalMaxFlightLevel()
        {
            return MaxFlightLevel(ASMass.Create());
        }
        #endregion

    }


}
