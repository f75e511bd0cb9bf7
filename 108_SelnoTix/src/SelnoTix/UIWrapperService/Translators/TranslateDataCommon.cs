namespace SelnoTix.UIWrapperService.Translators
{
    using ValneMex;
    using SelnoTix.UIWrapperService.DataContracts;

    /// <summary>
    /// This class contains static methods used to translate request
    /// </summary>
    public class TranslateDataCommon
    {
        /// <summary>
        /// Get the unit of the weight
        /// </summary>
        /// <param name="units">The units the request contains</param>
        /// <returns>The unit for the weigth</returns>
        internal static WeightUnit getUnitOfWeight(UnitsTypeUnit[] units)
        {
            // Pounds unless some Weight entry has exactly "KG" (case-sensitive); once set, later
            // entries never switch it back. An empty array gives Pounds.
            WeightUnit retVal = WeightUnit.Pound;
            if (units != null)
            {
                foreach (UnitsTypeUnit unit in units)
                {
                    if ((unit.Type == UnitsTypeUnitType.Weight) && (unit.Value == "KG"))
                    {
                        retVal = WeightUnit.Kilogram;
                    }
                }
            }
            else
            {
                // A null array throws instead of falling back to the default.
                throw new DataContracts.TranslateException("No information about units");
            }

            return retVal;
        }

        /// <summary>
        /// Set default unit values for GarneRix message.
        /// </summary>
        /// <param name="pressureInPascal">The pressure is given in Pascal</param>
        /// <returns>Default setting</returns>
        internal static UnitsTypeUnit[] SetUnits(bool pressureInPascal)
        {
            // One entry per unit type in fixed slots: time, pressure, speed, temperature, weight.
            // Only pressure varies; weight is always sent as "LB".
            UnitsTypeUnit[] retVal = new UnitsTypeUnit[5];

            // time in minutes
            retVal[0] = new UnitsTypeUnit()
            {
                Type = UnitsTypeUnitType.ElapsedTime,
                Value = "T",
            };

            // False gives "IN"; IsPresureInPascal also returns false when weather or QNH is
            // absent, so inches is the fallback.
            if (pressureInPascal == true)
            {
                // Pressure in Pascal
                retVal[1] = new UnitsTypeUnit()
                {
                    Type = UnitsTypeUnitType.Pressure,
                    Value = "HPA",
                };
            }
            else
            {
                // Pressure in inches of mercury
                retVal[1] = new UnitsTypeUnit()
                {
                    Type = UnitsTypeUnitType.Pressure,
                    Value = "IN",
                };
            }

            // speed in knots
            retVal[2] = new UnitsTypeUnit()
            {
                Type = UnitsTypeUnitType.Speed,
                Value = "KT",
            };

            // temp in celsius
            retVal[3] = new UnitsTypeUnit()
            {
                Type = UnitsTypeUnitType.Temperature,
                Value = "C",
            };

            // weight is pounds as default.
            retVal[4] = new UnitsTypeUnit()
            {
                Type = UnitsTypeUnitType.Weight,
                Value = "LB",
            };

            return retVal;
        }
    }
}
