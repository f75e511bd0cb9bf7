namespace WPFModule.AirportInformation.Services
{
    /// <summary>
    /// 
    /// </summary>
    public interface IContact
    {
        /// <summary>
        /// 
        /// </summary>
        string Header { get; }

        /// <summary>
        /// 
        /// </summary>
        string Name { get; }

        /// <summary>
        /// 
        /// </summary>
        string Phone { get; }

        /// <summary>
        /// 
        /// </summary>
        string Mobile { get; }

        /// <summary>
        /// 
        /// </summary>
        string Fax { get; }

        /// <summary>
        /// 
        /// </summary>
        string Email { get; }

        /// <summary>
        /// 
        /// </summary>
        string Remarks { get; }
    }
}
