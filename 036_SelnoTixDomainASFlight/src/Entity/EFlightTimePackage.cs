/*
 * Holds one ASTime value per flight time category, covering taxi, destination, alternates,
 * reserves and extra time plus minimum required and actual totals, and does nothing beyond storing
 * them. Eleven of the values sit in private fields behind properties whose setters store a new
 * value only when it compares unequal to the current one. Four more are auto-properties. Every
 * value starts null, and the ten-argument constructor fills all of the fields except the holding
 * time.
 */
using SelnoTix.Utility.ASUnits.Time;


namespace SelnoTix.Domain.ASFlight.Entity
{
    public class EFlightTimePackage
    {
        private ASTime m_TaxiTime   = null;
        private ASTime m_DestionationTime = null;
        private ASTime m_Alternate1Time = null;
        private ASTime m_Alternate2Time = null;
        private ASTime m_DepartureAlternateTime = null;
        private ASTime m_ContingencyTime = null;
        private ASTime m_FinalReservesTime = null;
        private ASTime m_HoldingTime = null;
        private ASTime m_ExtraTime = null;
        private ASTime m_MinimumRequiredTime = null;
        private ASTime m_ActualTime = null;

        /// <summary>
        /// Leaves every value null, so callers must set each property they later read; nothing here
        /// substitutes a zero time for a missing one.
        /// </summary>
        public EFlightTimePackage()
        { 
        }

        /// <summary>
        /// Arguments map in order to taxi, destination, alternate 1, alternate 2, departure
        /// alternate, contingency, final reserves, extra, minimum required and actual time. Holding
        /// time has no parameter and stays null, as do the four auto-properties, so it can only be
        /// given through HoldingTime.
        /// </summary>
        public EFlightTimePackage(ASTime taxiTime, 
                                  ASTime destinationTime, 
                                  ASTime alt1Time, 
                                  ASTime alt2Time, 
                                  ASTime daltTime,
                                  ASTime contTime,
                                  ASTime finalReservesTime,
                                  ASTime extraTime,
                                  ASTime minimumRequiredTime,
                                  ASTime actualTime
                                 )
        {
             m_TaxiTime              = taxiTime;
             m_DestionationTime      = destinationTime;
             m_Alternate1Time        = alt1Time;
             m_Alternate2Time        = alt2Time;
            m_DepartureAlternateTime = daltTime;
            m_ContingencyTime       = contTime;
            m_FinalReservesTime     = finalReservesTime;
            m_ExtraTime             = extraTime;
            m_MinimumRequiredTime   = minimumRequiredTime;
            m_ActualTime            = actualTime;
        }

        /// <summary>
        /// Neither constructor covers this value; it remains null until assigned directly.
        /// </summary>
        public ASTime CompanyTime { get; set; }


        public ASTime TaxiTime
        {
            get
            {
                return m_TaxiTime;
            }
            set
            {
                // The comparison uses ASTime's != operator if the type defines one, otherwise
                // reference inequality. If it compares by value, assigning an equal but distinct
                // instance keeps the old object in the field. The same pattern repeats in every
                // setter below.
                if (m_TaxiTime != value)
                {
                    m_TaxiTime = value;
                }
            }
        }

        /// <summary>
        /// Has no backing field and is not linked to DestinationTime; setting one leaves the other
        /// unchanged.
        /// </summary>
        public ASTime TripTimeAccurate { get; set; }

        public ASTime DestinationTime
        {
            get
            {
                return m_DestionationTime;
            }
            set
            {
                if (m_DestionationTime != value)
                {
                    m_DestionationTime = value;
                }
            }
        }

       public ASTime Alternate1Time
        {
            get
            {
                return m_Alternate1Time;
            }
            set
            {
                if (m_Alternate1Time != value)
                {
                    m_Alternate1Time = value;
                }
            }
        }

        public ASTime Alternate2Time
        {
            get
            {
                return m_Alternate2Time;
            }
            set
            {
                if (m_Alternate2Time != value)
                {
                    m_Alternate2Time = value;
                }
            }
        }

        public ASTime DepartureAlternateTime
        {
            get
            {
                return m_DepartureAlternateTime;
            }
            set
            {
                if ( m_DepartureAlternateTime != value )
                {
                    m_DepartureAlternateTime = value;
                }
            }
        }

        public ASTime ContingencyTime
        {
            get
            {
                return m_ContingencyTime;
            }
            set
            {
                if (m_ContingencyTime != value)
                {
                    m_ContingencyTime = value;
                }
            }
        }

        /// <summary>
        /// The only way to set m_HoldingTime, since neither constructor assigns it.
        /// </summary>
        public ASTime HoldingTime
        {
            get
            {
                return m_HoldingTime;
            }
            set
            {
                if (m_HoldingTime != value)
                {
                    m_HoldingTime = value;
                }
            }
        }

        public ASTime FinalReservesTime
        {
            get
            {
                return m_FinalReservesTime;
            }
            set
            {
                if (m_FinalReservesTime != value )
                {
                    m_FinalReservesTime = value ;
                }
            }
        }

       public ASTime ExtraTime
        {
            get
            {
                return m_ExtraTime;
            }
            set
            {
                if ( m_ExtraTime != value)
                {
                    m_ExtraTime = value;
                }
            }
        }

        /// <summary>
        /// Auto-property kept apart from ExtraTime and outside the constructor; starts null.
        /// </summary>
        public ASTime AdditionalTime { get; set; }


        /// <summary>
        /// Stored exactly as given; nothing in this class derives it from the other times, whereas
        /// the fuel package recomputes its minimum required fuel from its components.
        /// </summary>
        public ASTime MinimumRequiredTime
        {
            get
            {
                return m_MinimumRequiredTime;
            }
            set
            {
                if ( m_MinimumRequiredTime != value)
                {
                    m_MinimumRequiredTime = value;
                }
            }
        }

        public ASTime ActualTime
        {
            get
            {
                return m_ActualTime;
            }
            set
            {
                if (m_ActualTime != value)
                {
                    m_ActualTime = value;
                }
            }
        }

        /// <summary>
        /// Starts null and is set only from outside; no sum of the other times feeds it.
        /// </summary>
        public ASTime EnduranceTime { get; set; }
    }
}
