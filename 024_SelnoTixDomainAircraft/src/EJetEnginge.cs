namespace SelnoTix.Domain.Aircraft
{

	/// <summary>
	/// Class for defining a Jet Engine
	/// </summary>
	public class EJetEnginge : EEngine
	{

        #region Construction
        /// <summary>
        /// Adds nothing to EEngine; the engine kind is the type itself.
        /// </summary>
        public EJetEnginge(string manufactor) : base(manufactor)
        {

        }
        #endregion Construction

	}
}
