using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
namespace SelnoTix.Domain.ASFlight
{
	/// <summary>
	/// Represents an instance of <see cref="IEFlightAirwayData"/>
	/// </summary>
	public class EFlightAirwayData : IEFlightAirwayData
	{
		#region FIELDS
		/// <summary>
		/// Represents the <see cref="double"/> course of the arway in question
		/// </summary>
		private double m_AirWayCourse;
		/// <summary>
		/// Represents the airway identifier
		/// </summary>
		private string m_AirWayId;
		/// <summary>
		/// Represents the mininum flight level by the aieway
		/// </summary>
		private int m_AirWayMinFL;
		/// <summary>
		/// Represents the maximum flight level by the aieway
		/// </summary>
		private int m_AirWayMaxFL;
		/// <summary>
		/// Represents the cruise table of the airway
		/// </summary>
		private int m_AirWayCruiseTable;
		/// <summary>
		/// Represents if the airway has a compulsary point
		/// </summary>
		private bool m_AirWayCompulsaryPoint;
		#endregion

		/// <summary>
		/// Inializes a new instance with default values
		/// </summary>
		/// <param name="airWayId">The identifier for the airway</param>
		/// <param name="airWayCourse">The course of the airway</param>
		/// <param name="airWayMinFL">The minimum flight level on the airway</param>
		/// <param name="airWayMaxFL">The maximum flight level on the airway</param>
		/// <param name="airWayCruiseTable">The cruise table of the airway</param>
		/// <param name="airWayCompulsaryPoint">If the airway has a compulsary point</param>
		public EFlightAirwayData(string airWayId, double airWayCourse, int airWayMinFL, int airWayMaxFL, int airWayCruiseTable, bool airWayCompulsaryPoint)
		{
			// Plain data holder. No check is made that the minimum flight level is below the
			// maximum, or that the course lies within any range.
			m_AirWayId = airWayId;
			m_AirWayCourse = airWayCourse;
			m_AirWayMinFL = airWayMinFL;
			m_AirWayMaxFL = airWayMaxFL;
			m_AirWayCruiseTable = airWayCruiseTable;
			m_AirWayCompulsaryPoint = airWayCompulsaryPoint;
		}

		/// <summary>
		/// Gets and sets the airway identifier
		/// </summary>
		public string AirWayId
		{
			// All properties are freely settable, so an instance may change after it is built.
			get { return m_AirWayId; }
			set { m_AirWayId = value; }
		}

		/// <summary>
		/// Gets and sets the airway course
		/// </summary>
		public double AirWayCourse
		{
			get { return m_AirWayCourse; }
			set { m_AirWayCourse = value; }
		}

		/// <summary>
		/// Gets and sets the airways minimum flight level
		/// </summary>
		public int AirWayMinFL
		{
			get { return m_AirWayMinFL; }
			set { m_AirWayMinFL = value; }
		}

		/// <summary>
		/// Gets and sets the airways maximum flight level
		/// </summary>
		public int AirWayMaxFL
		{
			get { return m_AirWayMaxFL; }
			set { m_AirWayMaxFL = value; }
		}

		/// <summary>
		/// Gets and sets the airways cruise table
		/// </summary>
		public int AirWayCruiseTable
		{
			get { return m_AirWayCruiseTable; }
			set { m_AirWayCruiseTable = value; }
		}

		/// <summary>
		/// Gets and sets the airways compulsary point
		/// </summary>
		public bool AirWayCompulsaryPoint
		{
			// A single flag for the whole airway, not for each point along it.
			get { return m_AirWayCompulsaryPoint; }
			set { m_AirWayCompulsaryPoint = value; }
		}
	}
}
