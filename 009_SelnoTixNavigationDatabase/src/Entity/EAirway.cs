using System.Collections.Generic;

namespace SelnoTix.NavigationDatabase.Entity
{
    /// <summary>
    /// An airway: identifier, area code(s) and its ordered segments. Segments add themselves when
    /// they are built; merging appends the segments of other airways and records their ids.
    /// </summary>
    public class EAirway
    {
        private static int idCounter;

        private readonly List<int> m_MergedIds = new List<int>();

        public EAirway(int id, string identifier, string areaCode)
        {
            Id = id;
            Identifier = identifier;
            AreaCode = areaCode;
            Segments = new List<EAirwaySegment>();
        }

        public EAirway(string identifier, string areaCode) : this(--idCounter, identifier, areaCode)
        {
            // Airways built outside the database get negative ids so they never clash with stored
            // ones.
        }

        public int Id { get; private set; }
        public string Identifier { get; set; }
        public string AreaCode { get; set; }
        public List<EAirwaySegment> Segments { get; private set; }

        /// <summary>The airway that this one belongs to: its own id unless set.</summary>
        public int MainId
        {
            get { return m_MainId ?? Id; }
            set { m_MainId = value; }
        }

        private int? m_MainId;

        /// <summary>The point where the first segment starts, 0 without segments.</summary>
        public int FromPointId
        {
            get { return Segments.Count == 0 || Segments[0].From == null ? 0 : Segments[0].From.PointId; }
        }

        /// <summary>The point where the last segment ends, 0 without segments.</summary>
        public int ToPointId
        {
            get { return Segments.Count == 0 || Segments[Segments.Count - 1].To == null ? 0 : Segments[Segments.Count - 1].To.PointId; }
        }

        /// <summary>
        /// Records that the airway with the given id was joined into this one.
        /// </summary>
        public void MergedWith(int airwayId)
        {
            if (!m_MergedIds.Contains(airwayId))
            {
                m_MergedIds.Add(airwayId);
            }
        }

        /// <summary>
        /// True for the same airway, or when either one was joined into the other.
        /// </summary>
        public bool IsMergedWith(EAirway other)
        {
            if (other == null)
            {
                return false;
            }
            return other.Id == Id || m_MergedIds.Contains(other.Id) || other.m_MergedIds.Contains(Id);
        }
    }
}
