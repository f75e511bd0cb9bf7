/*
 * Replaces the built-in fuel wording in the column names and descriptions of two tables,
 * stdfuel.csv and fuelrules.csv, with three aliases from the feature settings. Instances come only
 * from CreateFromConfig because the constructor is private, and the aliases cannot change
 * afterwards. Table and column name checks ignore case. Input for any other table, or for a column
 * that does not match, is returned as given.
 */
using System;
using System.Linq;
using SelnoTix.Business.Configuration.Model;

namespace SelnoTix.DataEditor.DataReader.Converters
{
    internal class FuelAliasConverter : IColumnNameConverter, IColumnDescriptionConverter
    {
        private readonly string companyFuelAlias;
        private readonly string holdingFuelAlias;
        private readonly string extraFuelAlias;

        /// <summary>
        /// These are derived names for the two holding columns; with a holding alias of Reserve
        /// they read Reserve (quantity) and Reserve (minutes).
        /// </summary>
        private string HoldingAmountAlias => holdingFuelAlias + " (quantity)";
        private string HoldingMinutesAlias => holdingFuelAlias + " (minutes)";

        public static FuelAliasConverter CreateFromConfig(PPS8Configuration configuration)
        {
            var featureSettings = configuration.Features;
            return new FuelAliasConverter(featureSettings.CompanyFuelAlias, featureSettings.HoldingFuelAlias, featureSettings.ExtraFuelAlias);
        }


        private FuelAliasConverter(string companyFuelAlias, string holdingFuelAlias, string extraFuelAlias)
        {
            this.companyFuelAlias = companyFuelAlias;
            this.holdingFuelAlias = holdingFuelAlias;
            this.extraFuelAlias = extraFuelAlias;
        }


        /// <summary>
        /// Only exact matches that ignore case are renamed; for example, min fuel extra in
        /// STDFUEL.CSV with an extra alias of Contingency yields Contingency (quantity).
        /// </summary>
        public string ConvertName(string tableName, string columnName)
        {
            if (tableName.Equals("stdfuel.csv", StringComparison.InvariantCultureIgnoreCase))
            {
                if (columnName.Equals("company fuel", StringComparison.InvariantCultureIgnoreCase))
                {
                    return companyFuelAlias;
                }
                else if (columnName.Equals("min fuel extra", StringComparison.InvariantCultureIgnoreCase))
                {
                    return extraFuelAlias + " (quantity)";
                }
                else if (columnName.Equals("min fuel extra time", StringComparison.InvariantCultureIgnoreCase))
                {
                    return extraFuelAlias + " (minutes)";
                }
            }
            if (tableName.Equals("fuelrules.csv", StringComparison.InvariantCultureIgnoreCase))
            {
                if (columnName.Equals("holdmin", StringComparison.InvariantCultureIgnoreCase))
                {
                    return HoldingMinutesAlias;
                }
                else if (columnName.Equals("holdfuel", StringComparison.InvariantCultureIgnoreCase))
                {
                    return HoldingAmountAlias;
                }
            }
            return columnName;
        }

        public string ConvertDescription(string tableName, string columnDescription)
        {
            if (tableName.Equals("stdfuel.csv", StringComparison.InvariantCultureIgnoreCase))
            {
                if (columnDescription.Equals("company fuel", StringComparison.InvariantCultureIgnoreCase))
                {
                    return companyFuelAlias;
                }
                else if (columnDescription.Contains("Extra Fuel Time Spec"))
                {
                    // Both the Contains test and Replace match case exactly, so only the phrase
                    // Extra Fuel Time Spec is swapped for the alias followed by Time Spec.
                    return columnDescription.Replace("Extra Fuel Time Spec", extraFuelAlias + " Time Spec");
                }
            }
            if (tableName.Equals("fuelrules.csv", StringComparison.InvariantCultureIgnoreCase))
            {
                if (columnDescription.StartsWith("holding fuel in minutes", StringComparison.InvariantCultureIgnoreCase))
                {
                    // The StartsWith test ignores case but Replace does not, so only the exact
                    // spellings Holding fuel and Hold Fuel are rewritten. The second replacement
                    // points to the quantity column's new name.
                    return columnDescription.Replace("Holding fuel", holdingFuelAlias).Replace("Hold Fuel", HoldingAmountAlias);
                }
                else if (columnDescription.StartsWith("holding fuel in kg or lbs", StringComparison.InvariantCultureIgnoreCase))
                {
                    // This mirrors the minutes case: the quantity description names the minutes
                    // column, so Hold Min becomes the minutes alias.
                    return columnDescription.Replace("Holding fuel", holdingFuelAlias).Replace("Hold Min", HoldingMinutesAlias);
                }
            }
            return columnDescription;
        }
    }
}
