namespace SelnoTix.Domain.Aircraft
{

    /// <summary>
    /// Class for defining a Prop Engine
    /// </summary>
    public class EPropEnginge : EEngine
	{
        #region Construction
        /// <summary>
        /// The parameter is the manufacturer name passed to EEngine.
        /// </summary>
        public EPropEnginge(string p) : base(p)
        {

        }
        #endregion Construction
    }
}
