/*
 * Picks the wind source by subtype: historical, forecast, or fixed with an integer WindComponent.
 */
namespace SelnoTix.Domain.RouteGeneration.Entities
{
    public class Winds : EntityBase
    {
    }

    public class HistoricalWinds : Winds
    {
    }

    public class FixedWinds : Winds
    {
        public int WindComponent { get; set; }
    }

    public class ForecastWinds : Winds
    {
    }
}
