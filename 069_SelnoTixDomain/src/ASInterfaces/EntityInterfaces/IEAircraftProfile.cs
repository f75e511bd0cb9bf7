namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
    /// <summary>
    /// Interface describing an aircraft profile
    /// </summary>
    public interface IEAircraftProfile
    {
        /// <summary>
        /// The database id for the profile
        /// </summary>
        int Id { get; }

        /// <summary>
        /// The name of the profile
        /// </summary>
        string Name { get;  }

        /// <summary>
        /// Indicates whether the profile is default for an aircraft
        /// </summary>
        bool IsDefault { get; }
    }
}
