/*
 * Hands out a stable colour for each route index on a map, together with a matching text colour.
 * Indices 0 to 99 come from a fixed table that is built on first use. Any other index gets a
 * freshly generated random colour that differs from every stored value; that colour is then kept
 * under its index, so repeated calls for the same index return the same colour. Text colours come
 * from a separate sparse table, and indices absent from it get black. All state is static for the
 * life of the process, and GetRouteMapColor guards its dictionary with one lock object.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Media;

namespace SelnoTix.UIUtilities.ShowRoutesOnMapView
{
    public class RouteMapColorManager
    {
        #region Fields

        /// <summary>
        /// Guards m_ColorCollection, which GetRouteMapColor both reads and grows.
        /// </summary>
        private static readonly object m_ColorCollection_LockObject = new object();

        /// <summary>
        /// Maps an index to colour text in "#AARRGGBB" form. It is null until the first
        /// GetRouteMapColor call, then holds 0 to 99 plus every generated index.
        /// </summary>
        private static Dictionary<int, string> m_ColorCollection;

        /// <summary>
        /// Sparse map from index to text colour; indices not listed fall back to black in
        /// GetForegroundColor. Either GetRouteMapColor or GetForegroundColor fills it on first use.
        /// </summary>
        private static Dictionary<int, string> m_ForegroundColorCollection;

        /// <summary>
        /// One shared generator, used only under m_ColorCollection_LockObject.
        /// </summary>
        private static readonly Random m_Random = new Random();
        #endregion

        #region Methods


        /// <summary>
        /// Builds the fixed palette for indices 0 through 99. Each call returns a new dictionary,
        /// so the caller owns it and may add generated entries to it.
        /// </summary>
        private static Dictionary<int, string> CreateInitialColors()
        {

            Dictionary<int, string> colorCollection = new Dictionary<int, string>
            {
                {0, "#FFF70AE1" },
                {1, "#FF5D882C" },
                {2, "#FF6B22CB" },
                {3, "#FF92ED33" },
                {4, "#FFA92F4B" },
                {5, "#FFEAE14D" },
                {6, "#FFC0C9CF" },
                {7, "#FFB5AB48" },
                {8, "#FFE87958" },
                {9, "#FF550D79" },
                {10, "#FFB6BD5E" },
                {11, "#FFA5EADE" },
                {12, "#FF05B376" },
                {13, "#FFF63975" },
                {14, "#FFF5F9B5" },
                {15, "#FFAFDA42" },
                {16, "#FF34C57F" },
                {17, "#FFACFBB5" },
                {18, "#FF769FAB" },
                {19, "#FF03100F" },
                {20, "#FF33027F" },
                {21, "#FF6DA6CA" },
                {22, "#FFCD8C30" },
                {23, "#FF18666E" },
                {24, "#FF553045" },
                {25, "#FFBCE0EF" },
                {26, "#FF00D303" },
                {27, "#FFBDC25F" },
                {28, "#FF8709C1" },
                {29, "#FF311BF7" },
                {30, "#FF3301A2" },
                {31, "#FF66FB5C" },
                {32, "#FF428752" },
                {33, "#FF588DE6" },
                {34, "#FF127A48" },
                {35, "#FF8357CB" },
                {36, "#FF6FBABF" },
                {37, "#FFBB033C" },
                {38, "#FF0C753F" },
                {39, "#FF20E59D" },
                {40, "#FF08245D" },
                {41, "#FFE5E564" },
                {42, "#FFCCEE35" },
                {43, "#FF82DD00" },
                {44, "#FF9D15F1" },
                {45, "#FFD5E9B6" },
                {46, "#FF1604B2" },
                {47, "#FF2E5FC1" },
                {48, "#FF8C77FE" },
                {49, "#FF655986" },
                {50, "#FF1C21A2" },
                {51, "#FFB4E1BD" },
                {52, "#FFF02C95" },
                {53, "#FFE4B768" },
                {54, "#FF958640" },
                {55, "#FF661DED" },
                {56, "#FF4B56C9" },
                {57, "#FF7494BA" },
                {58, "#FFEB12EA" },
                {59, "#FFE8596D" },
                {60, "#FF666695" },
                {61, "#FFAFCC58" },
                {62, "#FFB6E833" },
                {63, "#FF93AEF2" },
                {64, "#FFB3314D" },
                {65, "#FF4960B3" },
                {66, "#FF342559" },
                {67, "#FF111A03" },
                {68, "#FFBC2517" },
                {69, "#FF5FA57D" },
                {70, "#FFD207D3" },
                {71, "#FF277D51" },
                {72, "#FFD3E6BA" },
                {73, "#FFE8B034" },
                {74, "#FFB91690" },
                {75, "#FF4A44D8" },
                {76, "#FF94A1B1" },
                {77, "#FF37B333" },
                {78, "#FF13554B" },
                {79, "#FF91F3A6" },
                {80, "#FF40F51F" },
                {81, "#FF6461BE" },
                {82, "#FFAB8BB4" },
                {83, "#FFFC757A" },
                {84, "#FFF84C74" },
                {85, "#FF255703" },
                {86, "#FF7271E0" },
                {87, "#FF3F2C27" },
                {88, "#FF1E9B54" },
                {89, "#FF9F1328" },
                {90, "#FF0542F3" },
                {91, "#FF13A7BB" },
                {92, "#FF1554B5" },
                {93, "#FFD29FB8" },
                {94, "#FF24982C" },
                {95, "#FF373F66" },
                {96, "#FFBFEEFD" },
                {97, "#FF471E81" },
                {98, "#FFC501C8" },
                {99, "#FFF746C6" }
            };

            return colorCollection;
        }

        /// <summary>
        /// Lists only the indices whose route colour needs a text colour other than black; every
        /// listed index maps to the same value.
        /// </summary>
        private static Dictionary<int, string> CreateForegroundColors()
        {

            Dictionary<int, string> colorCollection = new Dictionary<int, string>
            {
                {2, "#FFD3D3D3" },
                {4, "#FFD3D3D3" },
                {9, "#FFD3D3D3" },
                {19, "#FFD3D3D3" },
                {20, "#FFD3D3D3" },
                {23, "#FFD3D3D3" },
                {24, "#FFD3D3D3" },
                {28, "#FFD3D3D3" },
                {29, "#FFD3D3D3" },
                {30, "#FFD3D3D3" },
                {35, "#FFD3D3D3" },
                {40, "#FFD3D3D3" },
                {44, "#FFD3D3D3" },
                {46, "#FFD3D3D3" },
                {49, "#FFD3D3D3" },
                {50, "#FFD3D3D3" },
                {60, "#FFD3D3D3" },
                {64, "#FFD3D3D3" },
                {65, "#FFD3D3D3" },
                {66, "#FFD3D3D3" },
                {67, "#FFD3D3D3" },
                {68, "#FFD3D3D3" },
                {70, "#FFD3D3D3" },
                {74, "#FFD3D3D3" },
                {75, "#FFD3D3D3" },
                {76, "#FFD3D3D3" },
                {78, "#FFD3D3D3" },
                {81, "#FFD3D3D3" },
                {85, "#FFD3D3D3" },
                {87, "#FFD3D3D3" },
                {89, "#FFD3D3D3" },
                {90, "#FFD3D3D3" },
                {92, "#FFD3D3D3" },
                {95, "#FFD3D3D3" },
                {97, "#FFD3D3D3" },
                {98, "#FFD3D3D3" }

            };

            return colorCollection;
        }

        /// <summary>
        /// Returns the route colour for an index. Example: index 5 is parsed from the fixed table.
        /// Index 150 is absent, so a random colour is generated, checked against all stored strings
        /// and stored under 150, and later calls for 150 return that same colour. A negative index
        /// behaves like 150.
        /// </summary>
        public static System.Windows.Media.Color GetRouteMapColor(int index)
        {
            lock (m_ColorCollection_LockObject)
            {
                // Lazy creation happens inside the lock, so concurrent first calls build the route
                // table only once.
                if (m_ColorCollection == null)
                {
                    m_ColorCollection = CreateInitialColors();
                    m_ForegroundColorCollection = CreateForegroundColors();
                }

                // Any index not already present gets a new random colour, stored under the
                // requested index so later requests return the same colour.
                if (m_ColorCollection.ContainsKey(index))
                {
                    // ColorConverter parses the stored hex text back into a Color; the cast is
                    // needed because ConvertFromString returns object.
                    return (Color)ColorConverter.ConvertFromString(m_ColorCollection[index]);
                }

                var color = ColorGenerator();

                // Color.ToString gives the same "#AARRGGBB" text as the stored entries, so this
                // loop rejects any colour equal to a fixed or earlier generated one and draws
                // again. Each pass scans the whole dictionary.
                while (m_ColorCollection.Any(c => c.Value == color.ToString()))
                {
                    color = ColorGenerator();
                }

                // Storing under the requested index is what makes later calls for that index
                // return this same colour.
                m_ColorCollection.Add(index, color.ToString());

                return color;
            }
        }

        /// <summary>
        /// Returns the text colour drawn over a route of the given index: the table entry when the
        /// index is listed, otherwise black. Example: index 2 is listed and gets its table colour,
        /// while index 3 and any index above 99 get black.
        /// </summary>
        public static System.Windows.Media.Color GetForegroundColor(int index)
        {
            Color foreGroundColor = Colors.Black;
            if (m_ForegroundColorCollection == null)
            {
                m_ForegroundColorCollection = CreateForegroundColors();
            }
            if (m_ForegroundColorCollection.ContainsKey(index)) {
                foreGroundColor = (Color)ColorConverter.ConvertFromString(m_ForegroundColorCollection[index]);
            }
            return foreGroundColor;
        }

        /// <summary>
        /// Builds an opaque colour from three independent draws; Color.FromRgb sets alpha to 255,
        /// which matches the "#FF" prefix in the fixed table.
        /// </summary>
        private static Color ColorGenerator()
        {
            int red = GetNextRed();
            int green = GetNextGreen();
            int blue = GetNextBlue();

            return Color.FromRgb((byte)red, (byte)green, (byte)blue);
        }

        #region RandomColor

        /// <summary>
        /// Random.Next(255) returns 0 through 254, so the byte cast in ColorGenerator always fits.
        /// </summary>
        private static int GetNextRed()
        {
            // One shared Random, so the three calls for one colour draw independent values.
            return m_Random.Next(255);
        }

        /// <summary>
        /// Same range as the red channel.
        /// </summary>
        private static int GetNextGreen()
        {
            return m_Random.Next(255);
        }

        private static int GetNextBlue()
        {
            return m_Random.Next(255);
        }

        #endregion//RandomColor

        #endregion//Methods
    }
}
