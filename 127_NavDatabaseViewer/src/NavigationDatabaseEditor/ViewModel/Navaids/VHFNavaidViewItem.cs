/*
 * View item for a VHF navaid. It passes the base-class fields and VHF-specific details through
 * from the wrapped entity, using defaults when it is null. It also turns the additional-info code
 * into text.
 */
using SelnoTix.NavigationDatabase.Entity;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Utility.ASGeometry.Coordinates;

namespace NavigationDatabaseEditor.ViewModel.Navaids
{
    public class VhfNavaidViewItem : NavaidViewItemBaseClass
    {
        public VhfNavaidViewItem(EVHFNavaid vhfNavaid)
        {
            VhfNavaid = vhfNavaid;
        }

        public EVHFNavaid VhfNavaid { get; }

        public override string Identifier => VhfNavaid != null ? VhfNavaid.Identifier : string.Empty;

        public override string UIR => VhfNavaid != null ? VhfNavaid.UIR : string.Empty;

        public override string FIR => VhfNavaid != null ? VhfNavaid.FIR : string.Empty;

        public override ISphericalCoordinate Position => VhfNavaid?.Position;

        public override string ICAO => VhfNavaid != null ? VhfNavaid.ICAO : string.Empty;

        public override int Id => VhfNavaid?.Id ?? 0;

        public override int PointId => VhfNavaid?.PointId ?? 0;

        public override double MagneticVariation => VhfNavaid?.MagneticVariation ?? 0.0;

        public override string Frequency => VhfNavaid != null ? VhfNavaid.Frequency : string.Empty;

        public override string Name => VhfNavaid != null ? VhfNavaid.Name : string.Empty;

        /// <summary>
        /// Falls back to Unknown when the navaid is null.
        /// </summary>
        public EVHFNavaid.VHFType Type => VhfNavaid?.Type ?? EVHFNavaid.VHFType.Unknown;

        public override bool IsTerminalPoint { get; set; }

        public override IPoint Point => VhfNavaid;

        /// <summary>
        /// False when there is no navaid, otherwise whatever the entity's isVOR says.
        /// </summary>
        public bool IsVor => VhfNavaid != null && VhfNavaid.isVOR;

        /// <summary>
        /// Text form of the enum; empty only when the navaid is null.
        /// </summary>
        public string VHFType => VhfNavaid?.Type.ToString() ?? string.Empty;

        /// <summary>
        /// Converted with ToString, so the text depends on the type of PowerRange; empty when the
        /// navaid is null.
        /// </summary>
        public string PowerRange => VhfNavaid?.PowerRange.ToString() ?? string.Empty;

        public string AdditionalInfo => VhfNavaid != null ? VhfNavaid.AdditionalInfo : string.Empty;

        /// <summary>
        /// Recomputed on each read from the current AdditionalInfo.
        /// </summary>
        public string AdditionalInfoText => GetAdditionalInfoText(AdditionalInfo);

        /// <summary>
        /// Unlike the NDB and waypoint decoders, this one matches the whole string, not single
        /// positions. So "A" gives "Automatic Transcribed Weather Broadcast", while a two-character
        /// value such as "AB" matches no case and gives an empty string.
        /// </summary>
        public static string GetAdditionalInfoText(string additionalInfo)
        {
            string additionalInfoText = string.Empty;
            if (string.IsNullOrEmpty(additionalInfo))
            {
                return additionalInfoText;
            }

            switch (additionalInfo)
            {
                case "D":
                    additionalInfoText = "Biased ILSDME or ILSTACAN";
                    break;
                case "A":
                    additionalInfoText = "Automatic Transcribed Weather Broadcast";
                    break;
                case "B":
                    additionalInfoText = "Scheduled Weather Broadcast";
                    break;
                case "W":
                    additionalInfoText = "No Voice on Frequency";
                    break;
                // A single space passes the null-or-empty check above and is decoded as "Voice on
                // Frequency".
                case " ":
                    additionalInfoText += "Voice on Frequency";
                    break;
            }

            return additionalInfoText;
        }

        public string Collocation => VhfNavaid != null ? VhfNavaid.Collocation : string.Empty;
    }
}
