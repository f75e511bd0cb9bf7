namespace SelnoTix.Domain.Aircraft
{

	/// <summary>
	/// Class for defining a Turbo Prop Engine
	/// </summary>
	public class ETurboPropEnginge : EEngine
	{

        #region Construction
        /// <summary>
        /// Adds nothing to EEngine; the engine kind is the type itself.
        /// </summary>
        public ETurboPropEnginge(string manufactor) : base(manufactor)
        {

        }
        #endregion Construction
    }
}
