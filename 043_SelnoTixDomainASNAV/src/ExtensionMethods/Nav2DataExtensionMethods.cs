using SelnoTix.Domain.ASInterfaces.EntityInterfaces;

namespace SelnoTix.Domain.ASNAV.ExtensionMethods
{

    /// <summary>
    /// Class containing extension method for the new/old (old being old now but was once new) navigation database entities in the
    /// Domain.
    /// </summary>
    public static class Nav2DataExtensionMethods
    {

        /// <summary>
        /// Method to get a legacy name for this navigation data set (this would be the name the data
        /// sets were delivered with in the old naming data release format)
        /// </summary>
        /// <param name="navDataSet">Data set to get a name for</param>
        /// <returns>Name</returns>
        public static string LegacyName(this INAVDataSet navDataSet)
        {
            // A null data set gives an empty name instead of an exception.
            if (navDataSet == null)
            {
                return string.Empty;
            }

            // The name needs at least four characters for this substring; a shorter name throws.
            string part1 = "NAV" + navDataSet.Name.Substring(2, 2);
            string part2 = navDataSet.ValidTo.ToString("MMdd");
            // The legacy name joins "NAV", two characters of the name, the valid-to month and day,
            // and the name's last character.
            string part3 = navDataSet.Name.Substring(navDataSet.Name.Length - 1);
            string name = part1 + part2 + part3;


            return name;
        }






    }
}
