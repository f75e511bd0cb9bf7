/*
 * Multi-binding converter that formats an ASMoney in the bound currency with zero decimals. The
 * first value is the amount and the second is the currency unit.
 */
using System;
using System.Windows.Data;
using SelnoTix.Utility.ASUnits;
using SelnoTix.Utility.ASUnits.Currency;

namespace SelnoTix.UIUtilities.Converters
{
    public class ASMoneyConverter : IMultiValueConverter
    {
        #region IMultiValueConverter Members

        public object Convert(object[] values, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            ASMoney money = values[0] as ASMoney;
            ICurrencyUnit currencyUnit = values[1] as ICurrencyUnit;

            // Both values must be present with the right types, or the target keeps its current
            // value.
            if (money == null || currencyUnit == null)
            {
                return Binding.DoNothing;
            }
            else
            {
                return money.ToString(currencyUnit, 0);
            }
        }

        public object[] ConvertBack(object value, Type[] targetTypes, object parameter, System.Globalization.CultureInfo culture)
        {
            // One-way only.
            throw new NotSupportedException();
        }

        #endregion
    }
}
