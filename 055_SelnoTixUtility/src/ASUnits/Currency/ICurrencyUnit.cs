/*
 * Marker for currencies: Dollar and Euro treat any implementer as compatible.
 */
namespace SelnoTix.Utility.ASUnits.Currency
{
    public interface ICurrencyUnit : IUnit
    {
    }
}
