/*
 * Shared base for cruise profiles: a table of ACCruisePerformance keyed by weight and ISA point,
 * plus an EXTOPS flag, a weight limitation list, an index and a cost index. The two
 * PerformInterpolation overrides blend speed and fuel burn per hour, one across flight levels and
 * one across weights in pounds. Setting WeightLimits or IsExtops goes through a property
 * transaction on this object, while Index and CostIndex are plain properties.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Utilities.ASDesignPatterns.TransactionControl;
using SelnoTix.Utility.ASUnits;
using SelnoTix.Utility.ASUnits.ASMass;
using SelnoTix.Utility.ASUnits.Length;
using System;
using System.Collections.Generic;
using YAXLib;

namespace SelnoTix.Domain.Aircraft
{
	public abstract class EAircraftCruiseProfile : EAircraftPerformanceProfile<ACCruisePerformance>, IEAircraftCruiseProfile
	{
		private bool m_IsExtops;
		private IEWeightLimitationList weightLimits;
		
		public EAircraftCruiseProfile()
		{
			// Both constructors create an empty list, so WeightLimits is not null right after
			// construction.
			weightLimits = new EWeightLimitationList();
		}
		
		public EAircraftCruiseProfile(Dictionary<ASMass, Dictionary<ASISAPoint, ACCruisePerformance>> data) : base(data)
		{
			weightLimits = new EWeightLimitationList();
		}
		
		/// <summary>
		/// Virtual so a subclass can replace the accessors, as the non-indexed profile does with
		/// the setter.
		/// </summary>
		public virtual int Index { set; get; }



        /// <summary>
        /// Reads only FlightLevel.Level from each key; speed is read and rebuilt as ASLength in
        /// nautical miles and fuel burn in pounds, so both ends share one unit.
        /// </summary>
        protected override ACCruisePerformance PerformInterpolation(KeyValuePair<ASISAPoint, ACCruisePerformance> lowValue, KeyValuePair<ASISAPoint, ACCruisePerformance> highValue, ASISAPoint wishedPoint)
        {
            int levelLow = lowValue.Key.FlightLevel.Level;
            int levelHigh = highValue.Key.FlightLevel.Level;
			double lowSpeed = lowValue.Value.Speed.In<NauticalMile>();
			double highSpeed = highValue.Value.Speed.In<NauticalMile>();
			
			int wishedLevel = wishedPoint.FlightLevel.Level;

			ACCruisePerformance wishedCruisePerformance = new ACCruisePerformance();

			wishedCruisePerformance.Speed = ASLength.Create<NauticalMile>(LinearInterpolation(wishedLevel, levelLow,
				levelHigh, lowSpeed, highSpeed));
			
			double lowFuelBurn = lowValue.Value.FuelBurnPrHour.In<Pound>();
			double highFuelBurn = highValue.Value.FuelBurnPrHour.In<Pound>();
			
			wishedCruisePerformance.FuelBurnPrHour = ASMass.Create<Pound>(LinearInterpolation(wishedLevel, levelLow, levelHigh, lowFuelBurn, highFuelBurn));
            
			return wishedCruisePerformance;
        }

		/// <summary>
		/// Interpolates speed and fuel burn between two weights at one point, working in pounds.
		/// </summary>
		protected override ACCruisePerformance PerformInterpolation(KeyValuePair<ASISAPoint, ACCruisePerformance> lowValue, ASMass lowWeight, KeyValuePair<ASISAPoint, ACCruisePerformance> highValue, ASMass highWeight, ASMass wishedWeight)
		{
			double lowMass = lowWeight.In<Pound>();
			double highMass = highWeight.In<Pound>();
			double wishedMass = wishedWeight.In<Pound>();

			ACCruisePerformance wishedCruisePerformance = new ACCruisePerformance();
			wishedCruisePerformance.Speed = ASLength.Create<NauticalMile>(LinearInterpolation(wishedMass, lowMass, highMass,
				lowValue.Value.Speed.In<NauticalMile>(), highValue.Value.Speed.In<NauticalMile>()));
			wishedCruisePerformance.FuelBurnPrHour = ASMass.Create<Pound>(LinearInterpolation(wishedMass, lowMass, highMass,
				lowValue.Value.FuelBurnPrHour.In<Pound>(), highValue.Value.FuelBurnPrHour.In<Pound>()));
			return wishedCruisePerformance;
		}

		public new IECruisePerformance GetPerformanceData(ASISAPoint isapoint)
		{
			return  base.GetPerformanceData(isapoint);
		}

		public new IECruisePerformance GetPerformanceData(ASMass mass, ASISAPoint isapoint)
		{
			return base.GetPerformanceData(mass, isapoint);
		}
		
		public virtual IEWeightLimitationList WeightLimits
		{
			set
			{
				// The field is assigned before Commit; if anything throws first, Commit is not
				// reached, and leaving the using block disposes the transaction either way.
				using (var propTransaction = ASPropertyAutoTransaction.BeginTransaction(this, "WeightLimits"))
				{
					weightLimits = value;
					propTransaction.Commit();
				}
			}
			get { return weightLimits;}
		}
		
		public bool IsExtops
		{
			get { return m_IsExtops;}
			set
			{
				using (var isExtopsTransaction = ASPropertyAutoTransaction.BeginTransaction(this, "IsExtops"))
				{
					m_IsExtops = value;
					isExtopsTransaction.Commit();
				}
			}
		}

		/// <summary>
		/// Unlike IsExtops and WeightLimits, this property is set without a transaction.
		/// </summary>
		public int CostIndex { set; get; }
	}
}
