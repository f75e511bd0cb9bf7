/*
 * Wraps an APG ACOption as a read-only contamination option. Its fields pass straight through,
 * except the phase, whose text code is mapped to the flight-phase enum.
 */
using System;
using SelnoTix.Domain.ASRWAnalysis.APGServiceProxy;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;

namespace SelnoTix.Domain.ASRWAnalysis.Entity.Aircraft_Extension
{
    public class EAircraftContaminationOption
    {
        private ACOption m_Option;

        internal EAircraftContaminationOption(ACOption option)
        {
            m_Option = option;
        }

        public int ID
        {
            get { return m_Option.ID; }
        }

        public RunwayAnalysisFlightPhase Phase
        {
            get 
            {
                // Only the exact, case-sensitive codes "TO" and "LD" map to Takeoff and Landing;
                // any other value, including null, yields RunwayAnalysisFlightPhase.Null.
                if (m_Option.Phase == "TO")
                {
                    return RunwayAnalysisFlightPhase.Takeoff; 
                }
                else if (m_Option.Phase == "LD")
                {
                    return RunwayAnalysisFlightPhase.Landing;
                }
                else
                {
                    return RunwayAnalysisFlightPhase.Null;
                }
            }
        }

        public string Name
        {
            get { return m_Option.Name; }
        }

        public string Type
        {
            get { return m_Option.Type; }
        }

        public string Group
        {
            get { return m_Option.Group; }
        }

        public int[] ConflictingOptions
        {
            // The array is returned as held by the wrapped option, not copied, so element changes
            // made by a caller show through this wrapper.
            get { return m_Option.Conflicts; }
        }

        public string Keyword
        {
            get { return m_Option.Keyword; }
        }
    }
}
