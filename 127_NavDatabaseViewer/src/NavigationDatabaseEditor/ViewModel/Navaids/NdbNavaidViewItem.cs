/*
 * View item for an NDB navaid that passes the base-class fields through from the wrapped entity.
 * It uses defaults when the entity is null, and it turns the entity's class code into readable
 * multi-line text.
 */
using System;
using SelnoTix.NavigationDatabase.Entity;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Utility.ASGeometry.Coordinates;

namespace NavigationDatabaseEditor.ViewModel.Navaids
{
    public class NdbNavaidViewItem : NavaidViewItemBaseClass
    {
        public NdbNavaidViewItem(ENDBNavaid ndbNavaid)
        {
            NdbNavaid = ndbNavaid;
        }

        /// <summary>
        /// Can be null; every property below checks for that.
        /// </summary>
        public ENDBNavaid NdbNavaid { get; }

        public override string Identifier => NdbNavaid != null ? NdbNavaid.Identifier : string.Empty;

        public override string UIR => NdbNavaid != null ? NdbNavaid.UIR : string.Empty;

        public override string FIR => NdbNavaid != null ? NdbNavaid.FIR : string.Empty;

        public override ISphericalCoordinate Position => NdbNavaid?.Position;

        public override string ICAO => NdbNavaid != null ? NdbNavaid.ICAO : string.Empty;

        public override int Id => NdbNavaid?.Id ?? 0;

        public override int PointId => NdbNavaid?.PointId ?? 0;

        public override double MagneticVariation => NdbNavaid?.MagneticVariation ?? 0.0;

        public override string Frequency => NdbNavaid != null ? NdbNavaid.Frequency : string.Empty;

        public override string Name => NdbNavaid != null ? NdbNavaid.Name : string.Empty;

        public override bool IsTerminalPoint { get; set; }

        /// <summary>
        /// The wrapped entity itself is exposed as the point.
        /// </summary>
        public override IPoint Point => NdbNavaid;

        public string NavaidClass => NdbNavaid != null ? NdbNavaid.NavAidClass : string.Empty;

        /// <summary>
        /// Computed on every read from the current class code.
        /// </summary>
        public string NavaidClassText => GetNavaidClassText(NavaidClass);

        /// <summary>
        /// Builds text from up to five character positions of the class code, one position after
        /// another. Each matched position adds a line, and characters past position five are
        /// ignored. Example "HOL": H gives "NDB", O adds a line "Outer Marker", L adds a line
        /// "Locator". Example "H H B": NDB; the blank second character is trimmed, so it adds
        /// nothing; then High-powered NDB, Voice on Frequency and BFO Operation, each on its own
        /// line.
        /// </summary>
        public static string GetNavaidClassText(string navaidClass)
        {
            string navaidClassText = string.Empty;
            if (string.IsNullOrEmpty(navaidClass))
            {
                return navaidClassText;
            }

            // Only the first character is checked. An unknown letter adds nothing, and later
            // positions are still read.
            switch (navaidClass.Substring(0, 1))
            {
                case "H":
                    navaidClassText += "NDB";
                    break;
                case "M":
                    navaidClassText += "Marine Beacon";
                    break;
                case "S":
                    navaidClassText += "SABH";
                    break;
            }
            if (navaidClass.Length > 1)
            {
                var marker = navaidClass.Substring(1, 1).Trim();
                // A line break is added for any non-blank character, even one the switch below
                // does not match, so an unknown letter leaves an empty line.
                if (!string.IsNullOrEmpty(marker))
                {
                    navaidClassText += Environment.NewLine;
                }

                switch (marker)
                {
                    case "C":
                        navaidClassText += "Back Marker";
                        break;
                    case "I":
                        navaidClassText += "Inner Marker";
                        break;
                    case "M":
                        navaidClassText += "Middle Marker";
                        break;
                    case "O":
                        navaidClassText += "Outer Marker";
                        break;
                }
            }
            if (navaidClass.Length > 2)
            {
                var powerOutput = navaidClass.Substring(2, 1).Trim();
                if (!string.IsNullOrEmpty(powerOutput))
                {
                    navaidClassText += Environment.NewLine;
                }

                switch (powerOutput)
                {
                    case "H":
                        navaidClassText += "High-powered NDB";
                        break;
                    case "L":
                        navaidClassText += "Locator";
                        break;
                    case "M":
                        navaidClassText += "Low-powered NDB";
                        break;
                }
            }
            if (navaidClass.Length > 3)
            {
                // Unlike the other positions this character is not trimmed, so a space maps to
                // "Voice on Frequency". A one-character substring is never empty, so a line break
                // is always added here.
                var withVoice = navaidClass.Substring(3, 1);
                if (!string.IsNullOrEmpty(withVoice))
                {
                    navaidClassText += Environment.NewLine;
                }

                switch (withVoice)
                {
                    case "A":
                        navaidClassText += "Automatic Transcribed Weather Broadcast";
                        break;
                    case "B":
                        navaidClassText += "Scheduled Weather Broadcast";
                        break;
                    case "W":
                        navaidClassText += "No Voice on Frequency";
                        break;
                    case " ":
                        navaidClassText += "Voice on Frequency";
                        break;
                }
            }
            if (navaidClass.Length > 4)
            {
                var ndbOperatingMode = navaidClass.Substring(4, 1).Trim();
                if (!string.IsNullOrEmpty(ndbOperatingMode))
                {
                    navaidClassText += Environment.NewLine;
                }

                // "B" is the only value at this position that adds text.
                if(ndbOperatingMode == "B")
                {
                    navaidClassText += "BFO (Beat Frequency Oscillator) Operation";
                }
            }

            return navaidClassText;
        }
    }
}
