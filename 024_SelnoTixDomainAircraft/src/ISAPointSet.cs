using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASUnits;
using SelnoTix.Utility.ASUnits.Pressure;
using System;
using System.Collections.Generic;
using System.Linq;
using YAXLib;
using SelnoTix.Domain.Aircraft.Ressources;

namespace SelnoTix.Domain.Aircraft
{
	/// <summary>
	/// Defines a set of minimum ISAPoints that a profile should contain
	/// This class is a part of a solution to a known problem in yaxlib regarding the serialization of a dictionary with custom types as keys
	/// see http://yaxlib.codeplex.com/discussions/271919
	/// </summary>
	[YAXNotCollection]
	[YAXSerializableType(FieldsToSerialize=YAXSerializationFields.AttributedFieldsOnly)]
	public class ISAPointSet : IEnumerable<ASISAPoint>
	{
		/// <summary>
		/// Deviation 0 is never stored; every level implicitly has it.
		/// </summary>
		[YAXSerializableField]
		private ISet<ASFlightLevel> levelList;
		[YAXSerializableField]
		private ISet<int> m_ISADeriviations;
		
		/// <summary>
		/// Initializes a new instance of the <see cref="ISAPointSet"/> class.
		/// </summary>		
		public ISAPointSet()
		{
			levelList = new HashSet<ASFlightLevel>();
			m_ISADeriviations = new HashSet<int>();
		}
		
		/// <summary>
		/// Creates an ISAPoint set containing all possible combinations of levels and ISA-deriviations
		/// </summary>
		/// <returns>An ISA point set</returns>
		public ISet<ASISAPoint> CreateISAPointList()
		{
			// A hash set, so duplicates collapse, relying on ASISAPoint equality.
			ISet<ASISAPoint> points = new HashSet<ASISAPoint>();
			
			foreach (ASFlightLevel level in levelList)
			{
				ASISAPoint flPoint = new ASISAPoint();
				flPoint.FlightLevel = level;
				// Every level gets a zero-deviation point, whether or not deviations were added.
				flPoint.TemperatureDeriviation = 0;
				
				points.Add(flPoint);

				foreach (int derivation in m_ISADeriviations)
				{
					ASISAPoint tempPoint = new ASISAPoint();

					tempPoint.FlightLevel = level;
					tempPoint.TemperatureDeriviation = derivation;
					
					points.Add(tempPoint);
				}
			}
			
			return points;
		}
		
		/// <summary>
		/// Determines if a point is part of the ISAPoint list.
		/// </summary>
		/// <param name="point">The point.</param>
		public bool containsValue(ASISAPoint point)
		{
			if (point == null)
			{
				return false;
			}
			
			// Zero deviation counts for any stored level, matching CreateISAPointList.
			if (point.TemperatureDeriviation == 0 && levelList.Contains(point.FlightLevel))
			{
				return true;
			}
			else if (levelList.Contains(point.FlightLevel) && m_ISADeriviations.Contains(point.TemperatureDeriviation))
			{
				return true;
			}
			
			return false;
		}
		
		public void AddISADeriviation(int deriviation)
		{
			// Zero is implied for every level, so it is not stored.
			if (deriviation == 0)
			{
				return;
			}
			
			m_ISADeriviations.Add(deriviation);
		}
		
		public void AddFlightLevel(ASFlightLevel flightLevel)
		{
			if (flightLevel == null)
			{
				throw new ASAircraftException(SeverityLevel.Medium, StringRessource.ERR_FLIGHTLEVEL_NULL, new ArgumentNullException(), this);
			}
			

			// Duplicate levels are ignored.
			if (!levelList.Contains(flightLevel))
			{
				levelList.Add(flightLevel);
			}
					
		}
		
		public bool ContainsDeriviation(int isaDerriviation)
		{
			// Zero is always reported as contained, even when no levels exist.
			if (isaDerriviation == 0)
			{
				return true;
			}

			return m_ISADeriviations.Contains(isaDerriviation);
		}
		

		
		public IEnumerator<ASISAPoint> GetEnumerator()
		{
			// Enumeration rebuilds the point set every time; order follows the hash set.
			return CreateISAPointList().GetEnumerator();
		}

		System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
		{
			return CreateISAPointList().GetEnumerator();
		}
	}
}
