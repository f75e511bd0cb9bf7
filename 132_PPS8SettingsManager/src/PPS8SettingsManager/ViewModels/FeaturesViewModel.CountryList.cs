/*
 * Builds a fixed list of country display items, each pairing a three-letter ISO3ICAO code with an
 * English name, one Add call per country. The finished list is sorted by Name with OrderBy and
 * returned, so callers see name order whatever the order of the Add calls. Under a typical English
 * culture the Add calls already run in that order, and no two entries share a Name, so the stable
 * sort never falls back on the Add order. No code is derived from a name here; each pair is
 * written out literally, so a code and its name must be changed together.
 */
#region PPS8USERMANAGER_RALTENORCLASSES

using PPS8UserManager.DisplayItemClasses;
using PPS8UserManager.ViewModels;
using PPS8SettingsManager.ViewModels;
using System.Collections.Generic;
using System.Linq;

#endregion

namespace PPS8SettingsManager.ViewModels
{

    public partial class FeaturesViewModel : CorporateAccountViewModel
    {
  
        #region Member Functions

        /// <summary>
        /// Gets the country display item list.
        /// </summary>
        private List<CountryDisplayItem> GetCountryDisplayItemList()
        {
            // A new list is built on every call, so each caller gets its own list and items.
            // Changing one returned list does not affect the next call.
            List<CountryDisplayItem> country = new List<CountryDisplayItem>();

            // Create ICAO list
            country.Add(new CountryDisplayItem { ISO3ICAO = "AFG", Name = "Afghanistan" });
            // Every entry sets both properties in an object initializer. An item added without a
            // Name would compare as null in the OrderBy below, and the default comparer places
            // null before every string.
            country.Add(new CountryDisplayItem { ISO3ICAO = "ALB", Name = "Albania" });
            // The code need not begin with the name's first letter, as here. Mapping a name to a
            // code has to go through this list; the code cannot be derived from the name.
            country.Add(new CountryDisplayItem { ISO3ICAO = "DZA", Name = "Algeria" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "AND", Name = "Andorra" });
            // "Angola" and "Anguilla" share "Ang" and part at the fourth letter, o before u.
            country.Add(new CountryDisplayItem { ISO3ICAO = "AGO", Name = "Angola" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "AIA", Name = "Anguilla" });
            // The comparison runs over the whole name, spaces and words such as "and" included.
            // "Antigua and Barbuda" is still placed by its opening letters, before "Argentina".
            country.Add(new CountryDisplayItem { ISO3ICAO = "ATG", Name = "Antigua and Barbuda" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "ARG", Name = "Argentina" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "ARM", Name = "Armenia" });
            // "Australia" precedes "Austria": both start with "Austr", and then a sorts before i.
            country.Add(new CountryDisplayItem { ISO3ICAO = "AUS", Name = "Australia" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "AUT", Name = "Austria" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "AZE", Name = "Azerbaijan" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "BHR", Name = "Bahrain" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "BGD", Name = "Bangladesh" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "BRB", Name = "Barbados" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "BLR", Name = "Belarus" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "BEL", Name = "Belgium" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "BLZ", Name = "Belize" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "BEN", Name = "Benin" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "BMU", Name = "Bermuda" });
            // "Liberia" sorts before "Libya" at the fourth letter, e before y.
            country.Add(new CountryDisplayItem { ISO3ICAO = "BTN", Name = "Bhutan" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "BOL", Name = "Bolivia" });
            // "Bosnia and Herzegovina" and "Botswana" share "Bo" and part at the third letter, s
            // before t, so this entry comes first after sorting.
            country.Add(new CountryDisplayItem { ISO3ICAO = "BIH", Name = "Bosnia and Herzegovina" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "BWA", Name = "Botswana" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "BRA", Name = "Brazil" });
            // The two "British" names share their first eight characters, the space included.
            // "Indian" before "Virgin" decides their order.
            country.Add(new CountryDisplayItem { ISO3ICAO = "IOT", Name = "British Indian Ocean Territory" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "VGB", Name = "British Virgin Islands" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "BRN", Name = "Brunei" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "BGR", Name = "Bulgaria" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "BFA", Name = "Burkina Faso" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "BDI", Name = "Burundi" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "KHM", Name = "Cambodia" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "CMR", Name = "Cameroon" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "CAN", Name = "Canada" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "CPV", Name = "Cape Verde" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "CYM", Name = "Cayman Islands" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "CAF", Name = "Central African Republic" });
            // "Chad", "Chile" and "China" share "Ch". An a before i, then l before n, gives this
            // order after sorting.
            country.Add(new CountryDisplayItem { ISO3ICAO = "TCD", Name = "Chad" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "CHL", Name = "Chile" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "CHN", Name = "China" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "COL", Name = "Colombia" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "COM", Name = "Comoros" });
            // Congo-Brazzaville and the Democratic Republic of the Congo are two separate entries,
            // coded COG and COD. Sorting by name places them under C and under D.
            country.Add(new CountryDisplayItem { ISO3ICAO = "COG", Name = "Congo-Brazzaville" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "COK", Name = "Cook Islands" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "CRI", Name = "Costa Rica" });
            // The accented character sorts with its plain letter under the default culture
            // comparison. Under an ordinal comparison this entry would sort after "Cyprus", with
            // the names starting with "Cz".
            country.Add(new CountryDisplayItem { ISO3ICAO = "CIV", Name = "Côte d'Ivoire" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "HRV", Name = "Croatia" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "CUB", Name = "Cuba" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "CYP", Name = "Cyprus" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "CZE", Name = "Czechia" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "COD", Name = "Democratic Republic of the Congo" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "DNK", Name = "Denmark" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "DJI", Name = "Djibouti" });
            // "Dominica" is a prefix of "Dominican Republic". A string that is a prefix of a
            // longer one sorts first under both culture and ordinal comparison.
            country.Add(new CountryDisplayItem { ISO3ICAO = "DMA", Name = "Dominica" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "DOM", Name = "Dominican Republic" });
            // This entry is listed under its English name "East Timor", so it sorts under E even
            // though its code starts with T.
            country.Add(new CountryDisplayItem { ISO3ICAO = "TLS", Name = "East Timor" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "ECU", Name = "Ecuador" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "EGY", Name = "Egypt" });
            // "El Salvador" sorts under E because of its leading article. Its code SLV starts with
            // a different letter than its sorted position.
            country.Add(new CountryDisplayItem { ISO3ICAO = "SLV", Name = "El Salvador" });
            // "Equatorial Guinea" sorts under E, far from "Guinea" and "Guinea-Bissau", because
            // only the start of Name decides the position.
            country.Add(new CountryDisplayItem { ISO3ICAO = "GNQ", Name = "Equatorial Guinea" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "ERI", Name = "Eritrea" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "EST", Name = "Estonia" });
            // The lowercase first letter sorts together with uppercase names under the default
            // culture comparison. Under an ordinal comparison it would sort after every uppercase
            // name.
            country.Add(new CountryDisplayItem { ISO3ICAO = "SWZ", Name = "eSwatini" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "ETH", Name = "Ethiopia" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "FLK", Name = "Falkland Islands" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "FRO", Name = "Faroe Islands" });
            // The full name, not a short form, is the sort key, so this entry falls under F, after
            // "Faroe Islands".
            country.Add(new CountryDisplayItem { ISO3ICAO = "FSM", Name = "Federated States of Micronesia" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "FJI", Name = "Fiji" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "FIN", Name = "Finland" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "FRA", Name = "France" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "GAB", Name = "Gabon" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "GMB", Name = "Gambia" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "GEO", Name = "Georgia" });
            // The code DEU starts with D while the entry sorts under G. An item's position in the
            // result says nothing about its code.
            country.Add(new CountryDisplayItem { ISO3ICAO = "DEU", Name = "Germany" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "GHA", Name = "Ghana" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "GIB", Name = "Gibraltar" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "GRC", Name = "Greece" });
            // "Greece", "Greenland" and "Grenada" share "Gre". An e before n at the fourth letter
            // puts "Greenland" before "Grenada", and c before n at the fifth keeps "Greece" first.
            country.Add(new CountryDisplayItem { ISO3ICAO = "GRL", Name = "Greenland" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "GRD", Name = "Grenada" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "GTM", Name = "Guatemala" });
            // "Guernsey" comes before "Guinea" because e sorts before i at the third letter.
            country.Add(new CountryDisplayItem { ISO3ICAO = "GGY", Name = "Guernsey" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "GIN", Name = "Guinea" });
            // "Guinea" is a prefix of "Guinea-Bissau" and sorts first. The hyphen plays no part,
            // because the shorter name ends before it.
            country.Add(new CountryDisplayItem { ISO3ICAO = "GNB", Name = "Guinea-Bissau" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "GUY", Name = "Guyana" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "HTI", Name = "Haiti" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "HND", Name = "Honduras" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "HUN", Name = "Hungary" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "ISL", Name = "Iceland" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "IND", Name = "India" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "IDN", Name = "Indonesia" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "IRN", Name = "Iran" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "IRQ", Name = "Iraq" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "IRL", Name = "Ireland" });
            // "Isle of Man" sorts between "Ireland" and "Israel": r before s at the second letter,
            // then l before r at the third.
            country.Add(new CountryDisplayItem { ISO3ICAO = "IMN", Name = "Isle of Man" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "ISR", Name = "Israel" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "ITA", Name = "Italy" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "JAM", Name = "Jamaica" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "JPN", Name = "Japan" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "JEY", Name = "Jersey" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "JOR", Name = "Jordan" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "KAZ", Name = "Kazakhstan" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "KEN", Name = "Kenya" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "KIR", Name = "Kiribati" });
            // The code stored for this entry is "XXK", which is kept as written. Anything that
            // matches the selected country by ISO3ICAO must use this exact value.
            country.Add(new CountryDisplayItem { ISO3ICAO = "XXK", Name = "Kosovo" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "KWT", Name = "Kuwait" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "KGZ", Name = "Kyrgyzstan" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "LAO", Name = "Laos" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "LVA", Name = "Latvia" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "LBN", Name = "Lebanon" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "LSO", Name = "Lesotho" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "LBR", Name = "Liberia" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "LBY", Name = "Libya" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "LIE", Name = "Liechtenstein" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "LTU", Name = "Lithuania" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "LUX", Name = "Luxembourg" });
            // "Macedonia" precedes "Madagascar" because c sorts before d at the third letter.
            country.Add(new CountryDisplayItem { ISO3ICAO = "MKD", Name = "Macedonia" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "MDG", Name = "Madagascar" });
            // "Malawi" precedes "Malaysia": both start with "Mala", and then w sorts before y.
            country.Add(new CountryDisplayItem { ISO3ICAO = "MWI", Name = "Malawi" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "MYS", Name = "Malaysia" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "MDV", Name = "Maldives" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "MLI", Name = "Mali" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "MLT", Name = "Malta" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "MHL", Name = "Marshall Islands" });
            // "Mauritania" and "Mauritius" share their first six letters, and a before i at the
            // seventh gives this order.
            country.Add(new CountryDisplayItem { ISO3ICAO = "MRT", Name = "Mauritania" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "MUS", Name = "Mauritius" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "MEX", Name = "Mexico" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "MDA", Name = "Moldova" });
            // "Monaco", "Mongolia", "Montenegro" and "Montserrat" all start with "Mon". The
            // letters a, g and t order the first three, and e before s orders the last two.
            country.Add(new CountryDisplayItem { ISO3ICAO = "MCO", Name = "Monaco" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "MNG", Name = "Mongolia" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "MNE", Name = "Montenegro" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "MSR", Name = "Montserrat" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "MAR", Name = "Morocco" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "MOZ", Name = "Mozambique" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "MMR", Name = "Myanmar" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "NAM", Name = "Namibia" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "NRU", Name = "Nauru" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "NPL", Name = "Nepal" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "NZL", Name = "New Zealand" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "NIC", Name = "Nicaragua" });
            // "Niger" is a prefix of "Nigeria" and sorts before it.
            country.Add(new CountryDisplayItem { ISO3ICAO = "NER", Name = "Niger" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "NGA", Name = "Nigeria" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "NIU", Name = "Niue" });
            // "North Korea" sorts under N with the code PRK, while "South Korea" sorts under S
            // with KOR, so the two are never next to each other in the result.
            country.Add(new CountryDisplayItem { ISO3ICAO = "PRK", Name = "North Korea" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "NOR", Name = "Norway" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "OMN", Name = "Oman" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "PAK", Name = "Pakistan" });
            // "Palau" comes before "Palestinian Territories" because a sorts before e at the
            // fourth letter.
            country.Add(new CountryDisplayItem { ISO3ICAO = "PLW", Name = "Palau" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "PSE", Name = "Palestinian Territories" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "PAN", Name = "Panama" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "PNG", Name = "Papua New Guinea" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "PRY", Name = "Paraguay" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "PER", Name = "Peru" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "PHL", Name = "Philippines" });
            // "Pitcairn Islands" follows "Philippines" because h sorts before i at the second
            // letter.
            country.Add(new CountryDisplayItem { ISO3ICAO = "PCN", Name = "Pitcairn Islands" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "POL", Name = "Poland" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "PRT", Name = "Portugal" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "QAT", Name = "Qatar" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "ROU", Name = "Romania" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "RUS", Name = "Russia" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "RWA", Name = "Rwanda" });
            // The code stored for this entry is "NUL", which is kept as written. A lookup by
            // ISO3ICAO has to match this exact three-letter string, like every other entry.
            country.Add(new CountryDisplayItem { ISO3ICAO = "NUL", Name = "Sahrawi Arab Democratic Republic" });
            // The comma comes after "Saint H", so this entry is ordered against "Saint Kitts" by H
            // before K, and the comma never decides the order.
            country.Add(new CountryDisplayItem { ISO3ICAO = "SHN", Name = "Saint Helena, Ascension and Tristan da Cunha" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "KNA", Name = "Saint Kitts and Nevis" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "LCA", Name = "Saint Lucia" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "VCT", Name = "Saint Vincent and the Grenadines" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "WSM", Name = "Samoa" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "SMR", Name = "San Marino" });
            // Under the default culture comparison ã counts as a for primary order, so this entry
            // sorts after "San Marino" (n before o) and before "Saudi Arabia" (o before u). Under
            // an ordinal comparison ã has a higher code than every ASCII letter, and the entry
            // would move after "Syria", the last S name.
            country.Add(new CountryDisplayItem { ISO3ICAO = "STP", Name = "São Tomé and Príncipe" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "SAU", Name = "Saudi Arabia" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "SEN", Name = "Senegal" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "SRB", Name = "Serbia" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "SYC", Name = "Seychelles" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "SLE", Name = "Sierra Leone" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "SGP", Name = "Singapore" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "SVK", Name = "Slovakia" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "SVN", Name = "Slovenia" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "SLB", Name = "Solomon Islands" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "SOM", Name = "Somalia" });
            // The list is sorted by Name, not by code. This entry's code starts with Z, but it
            // appears among the names starting with "South".
            country.Add(new CountryDisplayItem { ISO3ICAO = "ZAF", Name = "South Africa" });
            // The four names starting with "South " are ordered by the letter after the space: A,
            // G, K, S.
            country.Add(new CountryDisplayItem { ISO3ICAO = "SGS", Name = "South Georgia and the South Sandwich Islands" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "KOR", Name = "South Korea" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "SSD", Name = "South Sudan" });
            // "Spain", coded ESP, sorts under S. A p before r and u places it ahead of "Sri Lanka"
            // and "Sudan".
            country.Add(new CountryDisplayItem { ISO3ICAO = "ESP", Name = "Spain" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "LKA", Name = "Sri Lanka" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "SDN", Name = "Sudan" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "SUR", Name = "Suriname" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "SWE", Name = "Sweden" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "CHE", Name = "Switzerland" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "SYR", Name = "Syria" });
            // "Taiwan" and "Tajikistan" share "Ta" and part at the third letter, i before j.
            country.Add(new CountryDisplayItem { ISO3ICAO = "TWN", Name = "Taiwan" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "TJK", Name = "Tajikistan" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "TZA", Name = "Tanzania" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "THA", Name = "Thailand" });
            // The name starts with "The", so this entry sorts under T next to "Thailand", not
            // under B. Renaming it would move it in the displayed list.
            country.Add(new CountryDisplayItem { ISO3ICAO = "BHS", Name = "The Bahamas" });
            // The name starts with "The", so this entry sorts under T, not under N. Renaming it
            // would move it in the displayed list.
            country.Add(new CountryDisplayItem { ISO3ICAO = "NLD", Name = "The Netherlands" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "TGO", Name = "Togo" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "TKL", Name = "Tokelau" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "TON", Name = "Tonga" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "TTO", Name = "Trinidad and Tobago" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "TUN", Name = "Tunisia" });
            // "Turkey", "Turkmenistan" and "Turks and Caicos Islands" share "Turk". The letters e,
            // m and s that follow give this order.
            country.Add(new CountryDisplayItem { ISO3ICAO = "TUR", Name = "Turkey" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "TKM", Name = "Turkmenistan" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "TCA", Name = "Turks and Caicos Islands" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "TUV", Name = "Tuvalu" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "UGA", Name = "Uganda" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "UKR", Name = "Ukraine" });
            // The three "United" names share "United " and are ordered by A, K and S after the
            // space. Their codes are ARE, GBR and USA.
            country.Add(new CountryDisplayItem { ISO3ICAO = "ARE", Name = "United Arab Emirates" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "GBR", Name = "United Kingdom" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "USA", Name = "United States" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "URY", Name = "Uruguay" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "UZB", Name = "Uzbekistan" });
            // "Vanuatu" precedes "Vatican City" because n sorts before t at the third letter.
            // Their codes VUT and VAT differ only in the middle letter.
            country.Add(new CountryDisplayItem { ISO3ICAO = "VUT", Name = "Vanuatu" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "VAT", Name = "Vatican City" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "VEN", Name = "Venezuela" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "VNM", Name = "Vietnam" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "YEM", Name = "Yemen" });
            country.Add(new CountryDisplayItem { ISO3ICAO = "ZMB", Name = "Zambia" });
            // Zimbabwe is the last Add and, with i after a, also sorts after Zambia, so it ends
            // the sorted list as well.
            country.Add(new CountryDisplayItem { ISO3ICAO = "ZWE", Name = "Zimbabwe"});

            // OrderBy uses the default string comparer, which in .NET Framework compares by the
            // current culture. So the final order depends on the user's culture, not only on the
            // order of the Add calls. Under a typical English culture, "Côte d'Ivoire" sorts
            // between "Costa Rica" and "Croatia", and "eSwatini" sorts between "Estonia" and
            // "Ethiopia" despite its lowercase first letter.
            List<CountryDisplayItem> sortedCountry = country.OrderBy(x => x.Name).ToList();

            // The result holds one item for each Add call above and is never empty. Its order is
            // the culture-dependent name order produced by the OrderBy call.
            return sortedCountry;
        }

        #endregion
    }
}
