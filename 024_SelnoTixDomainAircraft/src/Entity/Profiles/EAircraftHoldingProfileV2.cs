/*
 * Wraps a FuelFlowProfile value and renders it either as a short code or as display text, with a
 * static parser that reads the codes back. Only None, Feet1500 and TopofDescent are mapped; every
 * other value falls to the default branch.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;

namespace SelnoTix.Domain.Aircraft.Entity.Profiles
{

    public class EAircraftHoldingProfileV2
    {

        private FuelFlowProfile m_holdingprofile;

        public string Name { get {return TranslateToGUI();}}
        public FuelFlowProfile FuelFlowProfile { get { return m_holdingprofile; } set { m_holdingprofile = value; } }

        public string TranslatetoPPSEXE()
        {
            switch (this.FuelFlowProfile)
            {
                case FuelFlowProfile.None:
                    return "NONE";
                case FuelFlowProfile.Feet1500:
                    return "1500FT";
                case FuelFlowProfile.TopofDescent:
                    return "TOD";
                // Unmapped profiles are written as NONE, so they read back as None.
                default: return "NONE";
            }
        }

        public static FuelFlowProfile TranslateFromFLT(string FuelflowType)
        {
            switch (FuelflowType)
            {
                case "NONE":
                    return FuelFlowProfile.None;
                case "1500FT":
                    return FuelFlowProfile.Feet1500;
                case "TOD":
                    return FuelFlowProfile.TopofDescent;
                // Matching is exact and case-sensitive; null or unknown text yields None.
                default: return FuelFlowProfile.None;
            }
        }
        private string TranslateToGUI()
        {
            switch (this.FuelFlowProfile)
            {
                case FuelFlowProfile.None:
                    // None shows as an empty string, while unmapped values show as None.
                    return "";
                case FuelFlowProfile.Feet1500:
                    return "1500 feet";
                case FuelFlowProfile.TopofDescent:
                    return "Top of descent";
                default: return "None";
            }
        }
    }
}
