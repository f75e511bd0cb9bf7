using System.Linq;

namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces.WeatherEntities
{
    /// <summary>
    /// Data structure used for easy computations from vector and U/V wind components
    /// </summary>
    public interface IEWindUnit
    {
        /// <summary>
        /// U vector component
        /// </summary>
        double U_Component { get; }

        /// <summary>
        /// V vector component
        /// </summary>
        double V_Component { get; }

        /// <summary>
        /// Direction of wind
        /// </summary>
        int WindDirection { get; }

        /// <summary>
        /// Speed of wind
        /// </summary>
        double WindSpeed { get ; }
    }
}
